' Job L9: text functions of GlobalLibraryDLL.
Public Class TextTests

    ''' <summary>
    ''' The INI text covers these cases: a ';' comment line, a key commented out with '#', a value
    ''' with a trailing space, Port in two sections, Name and name differing only in case, and a key
    ''' with spaces around '='. Every line ends in CRLF.
    ''' </summary>
    Private Const INIFile As String = "; settings" & vbCrLf & "[Mail]" & vbCrLf & "Server=smtp.example.com" & vbCrLf & "#Port=1" & vbCrLf & "Port=25" & vbCrLf & "Greeting=Hello There " & vbCrLf &
                                      "[Other]" & vbCrLf & "Port=26" & vbCrLf & "Name=a" & vbCrLf & "name=b" & vbCrLf & "Spaced = x" & vbCrLf

    <Fact>
    Public Sub L9_TextFunctions()
        ' With the flag True, each URL, hashtag and mention becomes an anchor with
        ' target="_blank". The double space after the URL becomes one, the trailing ',' and '!'
        ' stay outside the links, and '<' is HTML-encoded.
        Assert.Equal("Read <A href=""http://example.com/a"" target=""_blank"">http://example.com/a</A> " &
                     "<A href=""http://twitter.com/search?q=%23news"" target=""_blank"">#news</A>, from " &
                     "<A href=""http://twitter.com/jane_doe/"" target=""_blank"">@jane_doe</A>! a&lt;b",
                     GlobalLibraryDLL.ConvertTwitterTweet_A_ToHTMLWithNewWindowFlag_B("Read http://example.com/a  #news, from @jane_doe! a<b", True))
        Assert.Equal("John Smith", GlobalLibraryDLL.ConvertToPropperCase("jOHN sMITH"))
        ' Each single quote is doubled.
        Assert.Equal("O''Brien''s", GlobalLibraryDLL.SQLDoubleQuote("O'Brien's"))
        ' Surrounding spaces are trimmed and the trailing zero is dropped.
        Assert.Equal("20.3", GlobalLibraryDLL.ProperlyFormatNumericString(" 20.30 "))
        ' Case-insensitive counting finds the capital A plus three a's, giving 4; case-sensitive
        ' counting gives 3.
        Assert.Equal(4, GlobalLibraryDLL.HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C("a", "A banana", False))
        ' Key and section match case-insensitively, and "#Port=1" is skipped, so the value is 25.
        Assert.Equal("25", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("port", "mail", INIFile))
        Assert.Equal("example.com", GlobalLibraryDLL.GetDomainNameFromEmailAddress("Jane@Example.COM"))
    End Sub

    <Fact>
    Public Sub L9_TweetRules()
        ' With the flag False there is no target attribute. The hashtag stops at '-', so only "#a"
        ' is linked. A lone '@' still becomes a link, with an empty name that leaves a double
        ' slash.
        Assert.Equal("<A href=""http://twitter.com/search?q=%23a"">#a</A>-b <A href=""http://twitter.com//"">@</A>",
                     GlobalLibraryDLL.ConvertTwitterTweet_A_ToHTMLWithNewWindowFlag_B("#a-b @", False))
        ' Double quotes are encoded as &quot;.
        Assert.Equal("&quot;hi&quot;", GlobalLibraryDLL.ConvertTwitterTweet_A_ToHTMLWithNewWindowFlag_B("""hi""", False))
        Assert.Equal("", GlobalLibraryDLL.ConvertTwitterTweet_A_ToHTMLWithNewWindowFlag_B("", True))
    End Sub

    <Fact>
    Public Sub L9_NumericStringRules()
        ' Trailing fractional zeros are removed, and the point goes too when nothing follows it.
        ' These give an empty string: a leading zero, a missing integer part, two points, a comma,
        ' a sign and a blank. The 20-digit value, beyond the range of Long, is returned unchanged.
        Dim Expected As New Dictionary(Of String, String) From {
            {"5", "5"}, {"5.00", "5"}, {"0.50", "0.5"}, {"1.050", "1.05"}, {"7.000", "7"},
            {"03", ""}, {".5", ""}, {"30.50.24", ""}, {"1,5", ""}, {"-1", ""}, {" ", ""}, {"99999999999999999999", "99999999999999999999"}}
        For Each Item As KeyValuePair(Of String, String) In Expected
            Assert.Equal(Item.Value, GlobalLibraryDLL.ProperlyFormatNumericString(Item.Key))
        Next
        Assert.Equal("", GlobalLibraryDLL.ProperlyFormatNumericString(Nothing))
    End Sub

    <Fact>
    Public Sub L9_INIKeyRules()
        ' The value keeps its trailing space.
        Assert.Equal("Hello There ", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("greeting", "MAIL", INIFile))
        Assert.Equal("26", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("Port", "Other", INIFile))
        ' Name and name in the same section count as a duplicate, so the lookup gives an empty
        ' string.
        Assert.Equal("", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("Name", "Other", INIFile))
        ' A key written with spaces around '=' is not found.
        Assert.Equal("", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("Spaced", "Other", INIFile))
        ' A key is looked up only in its own section, so Server from Mail is not seen in Other.
        Assert.Equal("", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("Server", "Other", INIFile))
        Assert.Equal("", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("Port", "Missing", INIFile))
        ' A second [Mail] header makes the lookup give an empty string.
        Assert.Equal("", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("Port", "Mail", INIFile & "[Mail]" & vbCrLf))
        ' LF-only line endings give an empty string, so CRLF separators are required.
        Assert.Equal("", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C("Port", "Mail", INIFile.Replace(vbCrLf, vbLf)))
        Assert.Equal("", GlobalLibraryDLL.GetKey_A_FromSection_B_FromINIFileString_C(Nothing, "Mail", INIFile))
    End Sub

    <Fact>
    Public Sub L9_CountingQuotingAndDomainRules()
        Assert.Equal(3, GlobalLibraryDLL.HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C("a", "A banana", True))
        ' '.' is counted literally.
        Assert.Equal(2, GlobalLibraryDLL.HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C(".", "a.b.c", False))
        ' A tab is not counted.
        Assert.Equal(0, GlobalLibraryDLL.HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C(vbTab, "a" & vbTab & "b", False))
        ' A search string of more than one character gives 0.
        Assert.Equal(0, GlobalLibraryDLL.HowManyTimesDoesCharacter_A_AppearInString_B_WithCaseSensitiveSwitch_C("ab", "abab", False))
        Assert.Equal("", GlobalLibraryDLL.SQLDoubleQuote(Nothing))
        Assert.Equal("", GlobalLibraryDLL.ConvertToPropperCase(""))
        ' An address without '@' gives an empty string.
        Assert.Equal("", GlobalLibraryDLL.GetDomainNameFromEmailAddress("jane.example.com"))
    End Sub

End Class
