' Stand-in for a mail server, for trying and testing CommandLineSMTP on this machine: a small SMTP
' server that takes what the program's mail client (Mono's System.Web.Mail) sends. It listens on
' 127.0.0.1, stores each message, as received, in a new .eml file in the folder, prints one line
' per message and relays nothing.
'
'   mono SmtpServer.exe <port> <folder> [<certificate.pfx> <username> <password>]
'
' With a certificate it offers STARTTLS; AUTH LOGIN succeeds (235) only for the username and
' password it was started with (535 otherwise). Mail is also taken without AUTH.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

''' <summary>
''' Main accepts connections without end and runs each one in Serve on its own background thread, so
''' sessions overlap. Serve keeps each session's sender, recipients, login and TLS state in locals
''' and dispatches on the upper-cased line. Decode and Address parse the arguments. MessageCounter,
''' raised with Interlocked, keeps the file names of one run distinct.
''' </summary>
Module SmtpServer

    Private MessageFolder As String
    Private ServerCertificate As X509Certificate2
    Private AcceptedUsername As String
    Private AcceptedPassword As String
    Private MessageCounter As Integer = 0
    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding("ISO-8859-1")

    Function Main(ByVal Arguments() As String) As Integer
        If Arguments.Length <> 2 AndAlso Arguments.Length <> 5 Then
            Console.Error.WriteLine("Usage: mono SmtpServer.exe <port> <folder> [<certificate.pfx> <username> <password>]")
            Return 1
        End If
        MessageFolder = Path.GetFullPath(Arguments(1))
        Directory.CreateDirectory(MessageFolder)
        If Arguments.Length = 5 Then
            ServerCertificate = New X509Certificate2(Arguments(2), "")
            AcceptedUsername = Arguments(3)
            AcceptedPassword = Arguments(4)
        End If
        Dim Listener As New TcpListener(IPAddress.Loopback, Integer.Parse(Arguments(0)))
        Listener.Start()
        Console.WriteLine("Listening on 127.0.0.1:" & Arguments(0) & ", messages into " & MessageFolder)
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Dim Session As New Thread(Sub() Serve(Client))
            Session.IsBackground = True
            Session.Start()
        Loop
    End Function

    ''' <summary>One SMTP session, from the greeting to QUIT or the closed connection.</summary>
    Private Sub Serve(ByVal Client As TcpClient)
        Dim Connection As Stream = Client.GetStream()
        Dim Reader As New StreamReader(Connection, Latin1)
        Dim Reply = Sub(Line As String)
                        Dim Bytes As Byte() = Latin1.GetBytes(Line & vbCrLf)
                        Connection.Write(Bytes, 0, Bytes.Length)
                        Connection.Flush()
                    End Sub
        Dim Sender As String = Nothing
        Dim Recipients As New List(Of String)
        Dim AuthenticatedUser As String = Nothing
        Dim UsingTLS As Boolean = False
        Try
            Reply("220 localhost SMTP stand-in ready")
            Do
                Dim Line As String = Reader.ReadLine()
                If Line Is Nothing Then Exit Do
                Dim Command As String = Line.ToUpperInvariant()
                If Command.StartsWith("HELO") Then
                    Reply("250 localhost")
                ElseIf Command.StartsWith("EHLO") Then
                    Reply("250-localhost")
                    If ServerCertificate IsNot Nothing AndAlso Not UsingTLS Then Reply("250-STARTTLS")
                    Reply("250 AUTH LOGIN")
                ElseIf Command = "STARTTLS" Then
                    If ServerCertificate Is Nothing OrElse UsingTLS Then
                        Reply("454 TLS not available")
                    Else
                        Reply("220 Ready to start TLS")
                        Dim Secure As New SslStream(Connection)
                        Secure.AuthenticateAsServer(ServerCertificate)
                        Connection = Secure
                        Reader = New StreamReader(Connection, Latin1)
                        UsingTLS = True
                        Sender = Nothing
                        Recipients.Clear()
                    End If
                ElseIf Command.StartsWith("AUTH LOGIN") Then
                    Dim GivenUsername As String
                    If Line.Length > 11 Then
                        GivenUsername = Decode(Line.Substring(11))
                    Else
                        Reply("334 " & Convert.ToBase64String(Encoding.ASCII.GetBytes("Username:")))
                        GivenUsername = Decode(Reader.ReadLine())
                    End If
                    Reply("334 " & Convert.ToBase64String(Encoding.ASCII.GetBytes("Password:")))
                    Dim GivenPassword As String = Decode(Reader.ReadLine())
                    If AcceptedUsername IsNot Nothing AndAlso GivenUsername = AcceptedUsername AndAlso GivenPassword = AcceptedPassword Then
                        AuthenticatedUser = GivenUsername
                        Reply("235 Authentication successful")
                    Else
                        Reply("535 Authentication credentials invalid")
                    End If
                ElseIf Command.StartsWith("AUTH") Then
                    Reply("504 Only AUTH LOGIN is supported")
                ElseIf Command.StartsWith("MAIL FROM:") Then
                    Sender = Address(Line.Substring(10))
                    Recipients.Clear()
                    Reply("250 OK")
                ElseIf Command.StartsWith("RCPT TO:") Then
                    If Sender Is Nothing Then
                        Reply("503 MAIL FROM first")
                    Else
                        Recipients.Add(Address(Line.Substring(8)))
                        Reply("250 OK")
                    End If
                ElseIf Command = "DATA" Then
                    If Recipients.Count = 0 Then
                        Reply("503 RCPT TO first")
                    Else
                        Reply("354 End data with <CR><LF>.<CR><LF>")
                        Dim Message As New StringBuilder()
                        Do
                            Dim DataLine As String = Reader.ReadLine()
                            ' If the connection closes during DATA, the partial message is still
                            ' stored below, where a real SMTP server would abandon the
                            ' transaction.
                            If DataLine Is Nothing OrElse DataLine = "." Then Exit Do
                            If DataLine.StartsWith("..") Then DataLine = DataLine.Substring(1)
                            Message.Append(DataLine).Append(vbCrLf)
                        Loop
                        Dim MessageFile As String = Path.Combine(MessageFolder, DateTime.Now.ToString("yyyyMMdd-HHmmss-") & Interlocked.Increment(MessageCounter).ToString("D4") & ".eml")
                        ' The file holds the data exactly as sent, without the Received trace line
                        ' that RFC 5321 has a receiving server add at the top.
                        File.WriteAllText(MessageFile, Message.ToString(), Latin1)
                        Console.WriteLine("From " & Sender & " to " & String.Join(", ", Recipients) & "; AUTH user: " & If(AuthenticatedUser, "(none)") & "; TLS: " & If(UsingTLS, "yes", "no") & "; file: " & MessageFile)
                        Sender = Nothing
                        Recipients.Clear()
                        Reply("250 OK: message stored")
                    End If
                ElseIf Command = "RSET" Then
                    Sender = Nothing
                    Recipients.Clear()
                    Reply("250 OK")
                ElseIf Command = "NOOP" Then
                    Reply("250 OK")
                ElseIf Command = "QUIT" Then
                    Reply("221 Bye")
                    Exit Do
                Else
                    Reply("500 Command not recognised")
                End If
            Loop
        Catch ex As Exception
            Console.Error.WriteLine("Session ended: " & ex.Message)
        Finally
            Client.Close()
        End Try
    End Sub

    Private Function Decode(ByVal Base64Text As String) As String
        Try
            Return Encoding.UTF8.GetString(Convert.FromBase64String(If(Base64Text, "").Trim()))
        Catch ex As FormatException
            Return ""
        End Try
    End Function

    ''' <summary>The address inside the angle brackets of a MAIL FROM or RCPT TO argument.</summary>
    Private Function Address(ByVal Argument As String) As String
        Dim Text As String = Argument.Trim()
        If Text.StartsWith("<") AndAlso Text.IndexOf(">") > 0 Then Text = Text.Substring(1, Text.IndexOf(">") - 1)
        Return Text
    End Function

End Module
