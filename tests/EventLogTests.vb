' Job L11: writing to the Application event log through GlobalLibraryDLL, with Mono's file-backed
' event log (MONO_EVENTLOG_TYPE=local:<folder>, set for each test) standing for the Windows one.
Public Class EventLogTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes to a new, empty log folder;
    ''' the Single() calls below rely on that.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & NewWorkingFolder())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the variable keeps later tests in the same process from writing into this
        ' test's folder.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
    End Sub

    <Fact>
    Public Sub L11_MessageIsWrittenToTheApplicationLogAndReadBack()
        Assert.True(GlobalLibraryDLL.InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C("Disk nearly full", "Warning", "Library Test"))
        Dim Entry As EventLogEntry = New EventLog("Application").Entries.Cast(Of EventLogEntry)().Single()
        Assert.Equal("Disk nearly full", Entry.Message)
        Assert.Equal("Library Test", Entry.Source)
        Assert.Equal(EventLogEntryType.Warning, Entry.EntryType)
    End Sub

    <Fact>
    Public Sub L11_EntryTypeIsOneOfFiveInAnyCaseAndEmptyInputIsRefused()
        ' "Critical" is not one of the five accepted entry types, so the call gives False; an
        ' empty message or a Nothing source is refused the same way.
        Assert.False(GlobalLibraryDLL.InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C("x", "Critical", "Library Test"))
        Assert.False(GlobalLibraryDLL.InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C("", "Error", "Library Test"))
        Assert.False(GlobalLibraryDLL.InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C("x", "Error", Nothing))
        ' The type name matches without regard to case, and only this one entry is written, as
        ' Single() confirms.
        Assert.True(GlobalLibraryDLL.InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C("Done", "SUCCESSAUDIT", "Library Test"))
        Assert.Equal(EventLogEntryType.SuccessAudit, New EventLog("Application").Entries.Cast(Of EventLogEntry)().Single().EntryType)
    End Sub

End Class
