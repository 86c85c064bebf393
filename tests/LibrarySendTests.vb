' Job L1: GlobalLibraryDLL's Send...Email... functions, called as a caller calls them, against the
' SMTP stand-in on ports 25 and 443 (the SSL functions use 443, the others 25).
Public Class LibrarySendTests

    ''' <summary>
    ''' All 13 arguments come in the order the library functions take them, so one delegate type
    ''' serves every mode.
    ''' </summary>
    Private Delegate Function SendFunction(ByVal ToAddress As String, ByVal ToName As String, ByVal FromAddress As String, ByVal FromName As String,
                                           ByVal ReplyToAddress As String, ByVal ReplyToName As String, ByVal Subject As String, ByVal Importance As String,
                                           ByVal Body As String, ByVal Server As String, ByVal Attachments As ArrayList, ByVal Username As String, ByVal Password As String) As Boolean

    ''' <summary>
    ''' Flags saying what each function should send; they pick the port and the expected AUTH and
    ''' TLS text.
    ''' </summary>
    Private Class Mode
        Public Name As String, HTML As Boolean, SSL As Boolean, NTLM As Boolean, Authenticated As Boolean, Send As SendFunction
    End Class

    ''' <summary>
    ''' Ten modes, one for each send function. The two unauthenticated functions take only 11
    ''' arguments, so lambdas drop the last two; the rest match the delegate and bind with
    ''' AddressOf. Authenticated is True for every mode but those two.
    ''' </summary>
    Private Shared ReadOnly Modes As Mode() = {
        New Mode With {.Name = "UnAuthenticated PlainText", .Send = Function(A, B, C, D, E, F, G, H, I, J, K, L, M) GlobalLibraryDLL.SendUnAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(A, B, C, D, E, F, G, H, I, J, K)},
        New Mode With {.Name = "UnAuthenticated HTML", .HTML = True, .Send = Function(A, B, C, D, E, F, G, H, I, J, K, L, M) GlobalLibraryDLL.SendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(A, B, C, D, E, F, G, H, I, J, K)},
        New Mode With {.Name = "Authenticated PlainText", .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M},
        New Mode With {.Name = "Authenticated HTML", .HTML = True, .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M},
        New Mode With {.Name = "SSL PlainText", .SSL = True, .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendSSLAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M},
        New Mode With {.Name = "SSL HTML", .HTML = True, .SSL = True, .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendSSLAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M},
        New Mode With {.Name = "NTLM PlainText", .NTLM = True, .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M},
        New Mode With {.Name = "NTLM HTML", .HTML = True, .NTLM = True, .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M},
        New Mode With {.Name = "SSL NTLM PlainText", .SSL = True, .NTLM = True, .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M},
        New Mode With {.Name = "SSL NTLM HTML", .HTML = True, .SSL = True, .NTLM = True, .Authenticated = True, .Send = AddressOf GlobalLibraryDLL.SendSSLAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M}}

    ''' <summary>Sends through the mode with valid arguments but for the ones given.</summary>
    Private Shared Function Send(ByVal SendMode As Mode, Optional ByVal ToAddress As String = "me@example.com", Optional ByVal ToName As String = "Jane Smith",
                                 Optional ByVal Importance As String = "High", Optional ByVal Attachments As ArrayList = Nothing,
                                 Optional ByVal Username As String = "bob", Optional ByVal Password As String = "secret", Optional ByVal Server As String = "localhost") As Boolean
        ' The sender, the reply-to and their names stay fixed. The subject and body carry the
        ' mode's name, so each stored message can be told apart.
        Return SendMode.Send(ToAddress, ToName, "you@example.com", "John Doe", "reply@example.com", "Reply Desk", "Library " & SendMode.Name,
                             Importance, "Body of " & SendMode.Name, Server, Attachments, Username, Password)
    End Function

    <Fact>
    Public Sub L1_EachSendFunctionDeliversItsMessage()
        Environment.CurrentDirectory = NewWorkingFolder()
        ' The attachment is a relative "C:\Attachment.txt" entry in the working folder made just
        ' above.
        File.WriteAllText("C:\Attachment.txt", "attached")
        Using Port25 As New SmtpStandIn(25), Port443 As New SmtpStandIn(443)
            For Each SendMode As Mode In Modes
                ' SSL modes go to the port 443 server, all others to port 25.
                Dim Server As SmtpStandIn = If(SendMode.SSL, Port443, Port25)
                ' The lines already received are counted; asking for one more and taking the last
                ' then picks this mode's message rather than one from an earlier pass of the loop.
                Dim Before As Integer = Server.Received(0).Count
                Assert.True(Send(SendMode, Attachments:=New ArrayList From {"C:\Attachment.txt"}), SendMode.Name)
                Dim Line As String = Server.Received(Before + 1).Last()
                Dim Message As String = SmtpStandIn.Message(Line)
                ' Only NTLM modes log in with the username, and only SSL modes show TLS.
                Assert.Contains("AUTH user: " & If(SendMode.NTLM, "bob", "(none)") & "; TLS: " & If(SendMode.SSL, "yes", "no") & ";", Line)
                ' The To and From names come back quoted; the Reply-To name below is unquoted.
                Assert.Contains("To: ""Jane Smith"" <me@example.com>", Message)
                Assert.Contains("From: ""John Doe"" <you@example.com>", Message)
                Assert.Contains("Reply-To: Reply Desk <reply@example.com>", Message)
                Assert.Contains("Subject: Library " & SendMode.Name, Message)
                ' The importance is given as "High" and arrives lower-cased.
                Assert.Contains("Importance: high", Message)
                Assert.Contains("Body of " & SendMode.Name, Message)
                Assert.Contains("Content-Type: " & If(SendMode.HTML, "text/html", "text/plain"), Message)
                ' The attachment's filename keeps the full Windows-form path.
                Assert.Contains("filename=""C:\Attachment.txt""", Message)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub L1_FailedChecksSendNothingAndARefusingServerGivesFalse()
        Environment.CurrentDirectory = NewWorkingFolder()
        Using Port25 As New SmtpStandIn(25), Port443 As New SmtpStandIn(443)
            For Each SendMode As Mode In Modes
                ' Each call breaks one check: a malformed To address, a Nothing To name, an
                ' unknown importance or a missing attachment.
                Assert.False(Send(SendMode, ToAddress:="not-an-address"), SendMode.Name)
                Assert.False(Send(SendMode, ToName:=Nothing), SendMode.Name)
                Assert.False(Send(SendMode, Importance:="urgent"), SendMode.Name)
                Assert.False(Send(SendMode, Attachments:=New ArrayList From {"C:\Missing.txt"}), SendMode.Name)
                ' An empty username is tried only on modes that take credentials.
                If SendMode.Authenticated Then Assert.False(Send(SendMode, Username:=""), SendMode.Name)
                ' A wrong password is tried only on NTLM modes, the ones that send AUTH, so the
                ' server refuses the login and the call gives False.
                If SendMode.NTLM Then Assert.False(Send(SendMode, Password:="wrong"), SendMode.Name)
            Next
            ' Neither server holds a message: the failed checks sent nothing, and the refused
            ' logins delivered nothing.
            Assert.Empty(Port25.Received(0))
            Assert.Empty(Port443.Received(0))
        End Using
    End Sub

    <Fact>
    Public Sub L1_SendsAtTheSameTimeEachUseTheirOwnServer()
        ' The server setting is process-wide: while another caller keeps sending to 127.0.0.2, where
        ' nothing listens, every send to localhost must still arrive there, and none of the other's.
        Using Port25 As New SmtpStandIn(25), Port443 As New SmtpStandIn(443)
            ' One hundred sends run on another thread to an address where nothing listens; each
            ' should give False.
            Dim Other As Task(Of Boolean()) = Task.Run(Function() Enumerable.Range(0, 100).Select(Function(i) Send(Modes(0), Server:="127.0.0.2")).ToArray())
            ' Five rounds of the ten modes make 50 sends to localhost, overlapping the other
            ' thread's sends.
            For Round As Integer = 1 To 5
                For Each SendMode As Mode In Modes
                    Assert.True(Send(SendMode), SendMode.Name)
                Next
            Next
            ' None of the other thread's sends succeeded, so none reached the servers here.
            Assert.DoesNotContain(True, Other.Result)
        End Using
    End Sub

End Class
