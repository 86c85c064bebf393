' Job L4: dates and durations through GlobalLibraryDLL.
Public Class DateTests

    ''' <summary>
    ''' Thursday 17 December 2026 goes back three days to Monday the 14th and loses its 3:30 PM.
    ''' </summary>
    <Fact>
    Public Sub L4_WeekStartSuffixRSSDateDurationsAndTheLaterDate()
        Assert.Equal(#12/14/2026#, GlobalLibraryDLL.GetDateOfFirstDayOfWeekContainingDate(#12/17/2026 3:30:00 PM#))
        Assert.Equal("nd", GlobalLibraryDLL.GetDateSuffixForDay(22))
        ' The test expects the clock time unchanged and zero-padded, labelled GMT.
        Assert.Equal("Tue, 15 Dec 2026 09:05:07 GMT", GlobalLibraryDLL.GetRSSFormattedDateForDate(#12/15/2026 9:05:07 AM#))
        ' 356 seconds is 5 × 60 + 56. The CMI form pads hours to four digits and gives seconds two
        ' decimals.
        Assert.Equal("5 Minutes, 56 Seconds", GlobalLibraryDLL.GetFormattedDurationForDurationInSeconds(356))
        Assert.Equal("0000:05:56.00", GlobalLibraryDLL.GetCMIDurationForDurationInSeconds(356))
        ' The order of the arguments does not change which date is returned.
        Assert.Equal(#12/15/2026#, GlobalLibraryDLL.GetTheMostRecentDateTimeOfDateTime_A_AndDateTime_B(#12/15/2026#, #12/14/2026#))
        Assert.Equal(#12/15/2026#, GlobalLibraryDLL.GetTheMostRecentDateTimeOfDateTime_A_AndDateTime_B(#12/14/2026#, #12/15/2026#))
    End Sub

    <Fact>
    Public Sub L4_WeekStartsOnMondayAndKeepsNoTime()
        ' Monday itself, even one second before midnight, maps to its own midnight.
        Assert.Equal(#12/14/2026#, GlobalLibraryDLL.GetDateOfFirstDayOfWeekContainingDate(#12/14/2026 11:59:59 PM#))
        ' Sunday is the last day of the week, so Sunday the 20th goes back six days to Monday the
        ' 14th.
        Assert.Equal(#12/14/2026#, GlobalLibraryDLL.GetDateOfFirstDayOfWeekContainingDate(#12/20/2026 8:00:00 AM#))
        ' The week start can fall in the previous year: Sunday 3 January 2027 gives Monday 28
        ' December 2026.
        Assert.Equal(#12/28/2026#, GlobalLibraryDLL.GetDateOfFirstDayOfWeekContainingDate(#1/3/2027#))
    End Sub

    <Fact>
    Public Sub L4_DaySuffixes()
        For Each Day As Integer In {1, 21, 31}
            Assert.Equal("st", GlobalLibraryDLL.GetDateSuffixForDay(Day))
        Next
        Assert.Equal("rd", GlobalLibraryDLL.GetDateSuffixForDay(23))
        ' 11, 12 and 13 take "th" even though they end in 1, 2 and 3, and 32 takes "th", not "nd".
        For Each Day As Integer In {11, 12, 13, 4, 32}
            Assert.Equal("th", GlobalLibraryDLL.GetDateSuffixForDay(Day))
        Next
        ' Only days below 1 give "".
        Assert.Equal("", GlobalLibraryDLL.GetDateSuffixForDay(0))
        Assert.Equal("", GlobalLibraryDLL.GetDateSuffixForDay(-1))
    End Sub

    <Fact>
    Public Sub L4_DurationsCarryWholeMinutesAndHoursAndLeaveOutZeroParts()
        ' The table shows the rules. Singular names are used for 1. Zero parts are left out, as
        ' 3605 shows. Hours never carry into days (90000 gives 25 Hours). CMI hours widen past
        ' four digits at 10000. Zero gives "" in both forms, while -5 gives an empty text but an
        ' all-zero CMI duration.
        Dim Expected As New Dictionary(Of Integer, String()) From {
            {1, {"1 Second", "0000:00:01.00"}},
            {61, {"1 Minute, 1 Second", "0000:01:01.00"}},
            {120, {"2 Minutes", "0000:02:00.00"}},
            {3600, {"1 Hour", "0001:00:00.00"}},
            {3605, {"1 Hour, 5 Seconds", "0001:00:05.00"}},
            {3661, {"1 Hour, 1 Minute, 1 Second", "0001:01:01.00"}},
            {90000, {"25 Hours", "0025:00:00.00"}},
            {36000000, {"10000 Hours", "10000:00:00.00"}},
            {0, {"", ""}},
            {-5, {"", "0000:00:00.00"}}}
        For Each Item As KeyValuePair(Of Integer, String()) In Expected
            Assert.Equal(Item.Value(0), GlobalLibraryDLL.GetFormattedDurationForDurationInSeconds(Item.Key))
            Assert.Equal(Item.Value(1), GlobalLibraryDLL.GetCMIDurationForDurationInSeconds(Item.Key))
        Next
    End Sub

    <Fact>
    Public Sub L4_TheDefaultDateIsNoDate()
        ' Nothing stands for the default DateTime, which counts as no date and gives "".
        Assert.Equal("", GlobalLibraryDLL.GetRSSFormattedDateForDate(Nothing))
        Assert.Equal("Fri, 01 Jan 2027 23:00:00 GMT", GlobalLibraryDLL.GetRSSFormattedDateForDate(#1/1/2027 11:00:00 PM#))
        ' The default DateTime in either place wins over the real date instead of losing to it as
        ' the earlier value.
        Assert.Equal(New DateTime, GlobalLibraryDLL.GetTheMostRecentDateTimeOfDateTime_A_AndDateTime_B(New DateTime, #12/15/2026#))
        Assert.Equal(New DateTime, GlobalLibraryDLL.GetTheMostRecentDateTimeOfDateTime_A_AndDateTime_B(#12/15/2026#, New DateTime))
    End Sub

End Class
