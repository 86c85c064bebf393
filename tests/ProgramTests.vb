' Jobs P1-P12: CommandLineSMTP.exe started under mono as a user starts it, against the SMTP stand-in.
Public Class ProgramTests

    ''' <summary>
    ''' The five required arguments, in the order the program requires; P1 shows that moving /to
    ''' ahead of /smtpserver is refused.
    ''' </summary>
    Private Const Mandatory As String = "/smtpserver:localhost /to:me@example.com /from:you@example.com /subject:""Monthly report"" /message:""Hello from the test."""

    ''' <summary>Sends with the mandatory arguments and the given options to a stand-in on the port; returns the stand-in's line and the stored message.</summary>
    Private Function Send(ByVal Options As String, Optional ByVal Port As Integer = 2525, Optional ByVal Arguments As String = Mandatory, Optional ByVal WorkingFolder As String = Nothing) As String()
        ' Each call gets a fresh server on its port, disposed when the call ends, so the next call
        ' can listen on the same port.
        Using Server As New SmtpStandIn(Port)
            Dim Output As String = ""
            ' /port goes between the arguments and the options; the run must exit with 0 and print
            ' exactly the success line.
            Assert.Equal(0, RunProgram(Arguments & " /port:" & Port & " " & Options, Output, WorkingFolder))
            Assert.Equal("Email sent successfully." & vbCrLf, Output)
            Dim Lines As List(Of String) = Server.Received()
            ' Each run must store exactly one message.
            Assert.Single(Lines)
            ' The first element is the server's line for the session, with the sender, recipient,
            ' AUTH user and TLS; the second is the stored message.
            Return {Lines(0), SmtpStandIn.Message(Lines(0))}
        End Using
    End Function

    <Fact>
    Public Sub P1_UsageForMissingOrMisorderedParameters()
        Dim Output As String = ""
        ' With no arguments the program exits with 1 and prints the error, then the usage text.
        Assert.Equal(1, RunProgram("", Output))
        Assert.StartsWith("Incorrect parameters.", Output)
        Assert.Contains("CommandLineSMTP Usage...", Output)

        ' All five arguments are present but /to comes before /smtpserver. Order matters, so the
        ' same usage output follows.
        Assert.Equal(1, RunProgram("/to:me@example.com /smtpserver:localhost /from:you@example.com /subject:S /message:M", Output))
        Assert.StartsWith("Incorrect parameters.", Output)
        Assert.Contains("CommandLineSMTP Usage...", Output)
    End Sub

    <Fact>
    Public Sub P2_PlainTextEmailWithFromDisplayName()
        Dim Received As String() = Send("/fromdisplayname:""John Doe""")
        ' With no credentials there is no AUTH user and no TLS.
        Assert.StartsWith("From you@example.com to me@example.com; AUTH user: (none); TLS: no", Received(0))
        ' With no display name given, To holds only the bracketed address.
        Assert.Contains("To: <me@example.com>", Received(1))
        Assert.Contains("From: ""John Doe"" <you@example.com>", Received(1))
        Assert.Contains("Subject: Monthly report", Received(1))
        Assert.Contains("Content-Type: text/plain", Received(1))
        Assert.Contains("Hello from the test.", Received(1))
    End Sub

    <Fact>
    Public Sub P3_BodyFromMessageFile()
        Dim WorkingFolder As String = NewWorkingFolder()
        ' Combining with the working folder gives an entry named "C:\EmailBody.txt" inside it, the
        ' same relative name the program resolves when started there.
        File.WriteAllText(Path.Combine(WorkingFolder, "C:\EmailBody.txt"), "Body read from the file.")
        ' The /messagefile argument is quoted whole and stands in place of /message.
        Dim Received As String() = Send("", Arguments:="/smtpserver:localhost /to:me@example.com /from:you@example.com /subject:Report ""/messagefile:C:\EmailBody.txt""", WorkingFolder:=WorkingFolder)
        Assert.Contains("Body read from the file.", Received(1))
    End Sub

    <Fact>
    Public Sub P4_HTMLEmail()
        ' The /message argument is quoted whole, so its space and the HTML tags reach the body
        ' unchanged.
        Dim Received As String() = Send("/format:html", Arguments:="/smtpserver:localhost /to:me@example.com /from:you@example.com /subject:Report ""/message:<b>Bold</b> text""")
        Assert.Contains("Content-Type: text/html", Received(1))
        Assert.Contains("<b>Bold</b> text", Received(1))
    End Sub

    <Fact>
    Public Sub P5_Attachments()
        Dim WorkingFolder As String = NewWorkingFolder()
        File.WriteAllText(Path.Combine(WorkingFolder, "C:\Report.txt"), "report")
        File.WriteAllText(Path.Combine(WorkingFolder, "C:\Figures.csv"), "1,2,3")
        ' /attachment may be given more than once; each file becomes its own part, named with its
        ' full path.
        Dim Received As String() = Send("""/attachment:C:\Report.txt"" ""/attachment:C:\Figures.csv""", WorkingFolder:=WorkingFolder)
        Assert.Contains("Content-Disposition: attachment; filename=""C:\Report.txt""", Received(1))
        Assert.Contains("Content-Disposition: attachment; filename=""C:\Figures.csv""", Received(1))
        ' The attachment's content is sent base64-encoded, so the test looks for the base64 form
        ' of its ASCII bytes.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("1,2,3")), Received(1))
    End Sub

    ' Basic authentication: Mono's System.Web.Mail sends no AUTH for smtpauthenticate 1, so the
    ' message arrives without it.
    <Fact>
    Public Sub P6_AuthenticatedEmail_TextAndHTML()
        ' Each Send call starts its own server, so the text run and the HTML run are checked
        ' apart.
        Dim Received As String() = Send("/username:bob /password:secret")
        Assert.Contains("Content-Type: text/plain", Received(1))
        Received = Send("/username:bob /password:secret /format:html")
        Assert.Contains("Content-Type: text/html", Received(1))
    End Sub

    <Fact>
    Public Sub P7_SSLAuthenticatedEmail_TextAndHTML()
        Dim Received As String() = Send("/username:bob /password:secret /usessl:yes")
        ' /usessl:yes with credentials makes the session run over TLS.
        Assert.Contains("; TLS: yes;", Received(0))
        Assert.Contains("Content-Type: text/plain", Received(1))
        Received = Send("/username:bob /password:secret /usessl:yes /format:html")
        Assert.Contains("; TLS: yes;", Received(0))
        Assert.Contains("Content-Type: text/html", Received(1))
    End Sub

    <Fact>
    Public Sub P8_NTLMAuthenticatedEmail_TextAndHTML()
        Dim Received As String() = Send("/username:bob /password:secret /usentlm:yes")
        ' /usentlm:yes makes the program log in with the username, without TLS.
        Assert.Contains("; AUTH user: bob; TLS: no;", Received(0))
        Assert.Contains("Content-Type: text/plain", Received(1))
        Received = Send("/username:bob /password:secret /usentlm:yes /format:html")
        Assert.Contains("; AUTH user: bob; TLS: no;", Received(0))
        Assert.Contains("Content-Type: text/html", Received(1))
    End Sub

    <Fact>
    Public Sub P9_SSLWithNTLM_TextAndHTML()
        ' With both flags the program logs in with the username over TLS.
        Dim Received As String() = Send("/username:bob /password:secret /usessl:yes /usentlm:yes")
        Assert.Contains("; AUTH user: bob; TLS: yes;", Received(0))
        Assert.Contains("Content-Type: text/plain", Received(1))
        Received = Send("/username:bob /password:secret /usessl:yes /usentlm:yes /format:html")
        Assert.Contains("; AUTH user: bob; TLS: yes;", Received(0))
        Assert.Contains("Content-Type: text/html", Received(1))
    End Sub

    <Fact>
    Public Sub P10_EachSupportedPortReachesTheServerOnThatPort()
        ' These are the six ports the program accepts; P11 shows 8080 refused. Each pass starts a
        ' server on that port, and the message must reach it.
        For Each Port As Integer In {25, 26, 443, 465, 587, 2525}
            Dim Received As String() = Send("", Port)
            Assert.Contains("Hello from the test.", Received(1))
        Next
    End Sub

    <Fact>
    Public Sub P11_BadInputIsRefusedWithItsMessage()
        Dim WorkingFolder As String = NewWorkingFolder()
        ' Each case maps an argument line to the text the output must start with. Most are
        ' Mandatory with one argument added or replaced, so only one check fails. /usessl without
        ' credentials is the refused combination.
        Dim Cases As New Dictionary(Of String, String) From {
            {Mandatory & " /format:text /format:html", "Duplicate /format: Parameter."},
            {Mandatory & " /colour:red", "Unknown optional parameter."},
            {Mandatory & " /format:pdf", "Invalid Message Format."},
            {Mandatory & " /port:8080", "Unsupported Port Number."},
            {Mandatory & " /username:bob", "Password required if Username specified."},
            {Mandatory & " /usessl:yes", "Invalid SSL/TLS/NTLM Combination."},
            {Mandatory & " ""/attachment:C:\Missing.zip""", "Missing Attachment file."},
            {Mandatory.Replace("/smtpserver:localhost", "/smtpserver:bad..server"), "Invalid SMTP Server."},
            {Mandatory.Replace("/to:me@example.com", "/to:me.example.com"), "Invalid To email address."},
            {Mandatory.Replace("/from:you@example.com", "/from:you@"), "Invalid From email address."},
            {"/smtpserver:localhost /to:me@example.com /from:you@example.com /subject:S ""/messagefile:C:\Missing.txt""", "Missing Message File."}}
        For Each Item As KeyValuePair(Of String, String) In Cases
            Dim Output As String = ""
            ' Every refusal exits with 1. The shared working folder holds no files, so both file
            ' cases report a missing file.
            Assert.Equal(1, RunProgram(Item.Key, Output, WorkingFolder))
            Assert.StartsWith(Item.Value & vbCrLf, Output)
        Next
    End Sub

    <Fact>
    Public Sub P12_FailedSendIsRetriedThenReportedAndLogged()
        Dim Output As String = ""
        Using Server As New SmtpStandIn(2525)
            Dim Started As DateTime = DateTime.Now
            ' The server refuses the NTLM login with the wrong password, so the send fails, is
            ' tried again after a wait, and fails again.
            Assert.Equal(1, RunProgram(Mandatory & " /port:2525 /username:bob /password:wrong /usentlm:yes", Output))
            ' The run must last at least five seconds, the wait before the second try.
            Assert.True(DateTime.Now - Started >= TimeSpan.FromSeconds(5), "the send is tried once more after five seconds")
            Assert.StartsWith("Unable to send email.", Output)
            ' The output includes the server's 535 reply.
            Assert.Contains("535", Output)
            ' Neither attempt stored a message.
            Assert.Empty(Server.Received(0))
        End Using

        Dim EventLogFolder As String = NewWorkingFolder()
        ' The port 2525 server is gone and nothing listens on 587, so the send fails. A folder for
        ' the event log is passed in, and the entry is then looked for there.
        Assert.Equal(1, RunProgram(Mandatory & " /port:587", Output, EventLogFolder:=EventLogFolder))
        Assert.StartsWith("Unable to send email.", Output)
        ' All files under the log folder are read and joined, so the check does not depend on how
        ' entries are laid out in files.
        Dim Logged As String = String.Join("", Directory.GetFiles(EventLogFolder, "*", SearchOption.AllDirectories).Select(Function(LogFile) File.ReadAllText(LogFile)))
        Assert.Contains("Source: Command Line SMTP", Logged)
        Assert.Contains("Unable to send email.", Logged)
    End Sub

End Class
