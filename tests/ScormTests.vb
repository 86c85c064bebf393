Imports System.Xml

' Job L7: SCORM 1.2 and SCORM 2004 manifests through GlobalLibraryDLL.
Public Class ScormTests

    ''' <summary>
    ''' Wraps the library call so that tests pass arguments in the order title, mastery score,
    ''' launch page, custom ID, description, launch data; the defaults give every manifest a
    ''' description with an angle bracket and some launch data, so escaping and the launch-data
    ''' element are exercised unless a test overrides them.
    ''' </summary>
    Private Shared Function Scorm12(ByVal Title As String, ByVal MasteryScore As Integer, Optional ByVal LaunchPage As String = "content/index.html", Optional ByVal CustomID As String = "", Optional ByVal Description As String = "About <fire>", Optional ByVal LaunchData As String = "lang=en") As String
        Return GlobalLibraryDLL.GetCompleteSCORM12ManifestFileStringForSCOTitle_A_AndDescription_B_AndMasteryScore_C_AndLaunchPage_D_AndLaunchData_E_AndCustomModuleID_F(Title, Description, MasteryScore, LaunchPage, LaunchData, CustomID)
    End Function

    ''' <summary>
    ''' Same parameters and defaults as Scorm12, so both fit the same Func type in the identifier
    ''' test.
    ''' </summary>
    Private Shared Function Scorm2004(ByVal Title As String, ByVal MasteryScore As Integer, Optional ByVal LaunchPage As String = "content/index.html", Optional ByVal CustomID As String = "", Optional ByVal Description As String = "About <fire>", Optional ByVal LaunchData As String = "lang=en") As String
        Return GlobalLibraryDLL.GetCompleteSCORM2004ManifestFileStringForSCOTitle_A_AndDescription_B_AndMasteryScore_C_AndLaunchPage_D_AndLaunchData_E_AndCustomModuleID_F(Title, Description, MasteryScore, LaunchPage, LaunchData, CustomID)
    End Function

    ''' <summary>Parses the manifest, which fails the test when it is not well-formed XML.</summary>
    Private Shared Function Parse(ByVal Manifest As String) As XmlDocument
        Dim Document As New XmlDocument()
        Document.LoadXml(Manifest)
        Return Document
    End Function

    <Fact>
    Public Sub L7_ManifestsForOneSCO()
        ' With no custom ID, the expected identifier is "manifest-" plus the title without its
        ' spaces and ampersand: "Fire Safety & You" gives "FireSafetyYou". Because the document
        ' parses and InnerText gives back "&" and "<fire>", those characters must have been
        ' escaped in the XML.
        Dim Manifest12 As XmlDocument = Parse(Scorm12("Fire Safety & You", 80))
        Assert.Equal("manifest-FireSafetyYou", Manifest12.DocumentElement.GetAttribute("identifier"))
        ' Index 0 is the title and index 1 the description, in document order.
        Assert.Equal("Fire Safety & You", Manifest12.GetElementsByTagName("langstring")(0).InnerText)
        Assert.Equal("About <fire>", Manifest12.GetElementsByTagName("langstring")(1).InnerText)
        ' SCORM 1.2 keeps the mastery score as an integer percentage, so 80 stays "80".
        Assert.Equal("80", Manifest12.GetElementsByTagName("adlcp:masteryscore")(0).InnerText)
        Assert.Equal("lang=en", Manifest12.GetElementsByTagName("adlcp:datafromlms")(0).InnerText)
        Assert.Equal("content/index.html", CType(Manifest12.GetElementsByTagName("resource")(0), XmlElement).GetAttribute("href"))

        ' A custom ID replaces the title-derived part of the identifier.
        Dim Manifest2004 As XmlDocument = Parse(Scorm2004("Fire Safety & You", 75, CustomID:="Fire2004"))
        Assert.Equal("manifest-Fire2004", Manifest2004.DocumentElement.GetAttribute("identifier"))
        Dim Titles As XmlNodeList = Manifest2004.SelectNodes("//*[local-name()='title']/*[local-name()='string']")
        ' The title is expected in three places. Matching by local name ignores namespace
        ' prefixes.
        Assert.Equal(3, Titles.Count)
        For Each Title As XmlNode In Titles
            Assert.Equal("Fire Safety & You", Title.InnerText)
        Next
        ' SCORM 2004 states mastery as a normalized measure, the score divided by 100: 75 becomes
        ' "0.75".
        Assert.Equal("0.75", Manifest2004.GetElementsByTagName("imsss:minNormalizedMeasure")(0).InnerText)
        ' Launch data comes before the sequencing block, under SCORM 2004's element name.
        Assert.Equal("adlcp:dataFromLMS", Manifest2004.GetElementsByTagName("imsss:sequencing")(0).PreviousSibling.Name)
        Assert.Equal("lang=en", Manifest2004.GetElementsByTagName("imsss:sequencing")(0).PreviousSibling.InnerText)
        Assert.Equal("content/index.html", CType(Manifest2004.GetElementsByTagName("resource")(0), XmlElement).GetAttribute("href"))
    End Sub

    <Fact>
    Public Sub L7_MasteryScoreRules()
        ' The expected format is two decimals with a trailing zero kept (50 gives "0.50", 5 gives
        ' "0.05"). The ends of the range are written as "0" and "1".
        Dim Measures As New Dictionary(Of Integer, String) From {{0, "0"}, {5, "0.05"}, {50, "0.50"}, {100, "1"}}
        For Each Item As KeyValuePair(Of Integer, String) In Measures
            Assert.Equal(Item.Value, Parse(Scorm2004("Fire", Item.Key)).GetElementsByTagName("imsss:minNormalizedMeasure")(0).InnerText)
            Assert.Equal(Item.Key.ToString, Parse(Scorm12("Fire", Item.Key)).GetElementsByTagName("adlcp:masteryscore")(0).InnerText)
        Next
        ' Scores just outside 0 to 100 still give a parseable manifest, but without mastery: the
        ' whole sequencing block is missing in 2004, and the masteryscore element is missing in
        ' 1.2.
        For Each Score As Integer In {-1, 101}
            Assert.Equal(0, Parse(Scorm2004("Fire", Score)).GetElementsByTagName("imsss:sequencing").Count)
            Assert.Equal(0, Parse(Scorm12("Fire", Score)).GetElementsByTagName("adlcp:masteryscore").Count)
        Next
        ' Unlike -1, a score of -2 gives no manifest at all.
        Assert.Equal("", Scorm12("Fire", -2))
        Assert.Equal("", Scorm2004("Fire", -2))
    End Sub

    <Fact>
    Public Sub L7_IdentifierLaunchPageAndMissingInputRules()
        ' The explicit Func fixes the array's element type, and AddressOf Scorm2004 is converted
        ' to it, so each rule below runs against both versions.
        For Each Manifest As Func(Of String, Integer, String, String, String, String, String) In {New Func(Of String, Integer, String, String, String, String, String)(AddressOf Scorm12), AddressOf Scorm2004}
            ' A 40-character custom ID is cut to its first 30 characters in the identifier.
            Assert.Equal("manifest-" & New String("a"c, 30), Parse(Manifest("Fire", 80, "index.html", New String("a"c, 40), "", "")).DocumentElement.GetAttribute("identifier"))
            ' A custom ID containing a hyphen gives an empty string.
            Assert.Equal("", Manifest("Fire", 80, "index.html", "mod-1", "", ""))
            ' A launch page that starts with a host name and carries a query string is accepted.
            Assert.NotEqual("", Manifest("Fire", 80, "www.example.com/sco.html?lang=en", "", "", ""))
            ' The ampersand in the query survives attribute escaping and comes back unchanged from
            ' GetAttribute.
            Assert.Equal("www.example.com/sco.html?lang=en&level=2", CType(Parse(Manifest("Fire", 80, "www.example.com/sco.html?lang=en&level=2", "", "", "")).GetElementsByTagName("resource")(0), XmlElement).GetAttribute("href"))
            ' A launch page with a leading slash, or one using backslashes, gives an empty string.
            Assert.Equal("", Manifest("Fire", 80, "/sco.html?lang=en", "", "", ""))
            Assert.Equal("", Manifest("Fire", 80, "content\index.html", "", "", ""))
            ' Nothing in any of the string arguments gives an empty string rather than an
            ' exception.
            Assert.Equal("", Manifest(Nothing, 80, "index.html", "", "", ""))
            Assert.Equal("", Manifest("Fire", 80, "index.html", Nothing, "", ""))
            Assert.Equal("", Manifest("Fire", 80, "index.html", "", Nothing, ""))
            Assert.Equal("", Manifest("Fire", 80, "index.html", "", "", Nothing))
            ' An empty description leaves the description element out entirely.
            Assert.Equal(0, Parse(Manifest("Fire", 80, "index.html", "", "", "")).GetElementsByTagName("description").Count)
        Next
    End Sub

End Class
