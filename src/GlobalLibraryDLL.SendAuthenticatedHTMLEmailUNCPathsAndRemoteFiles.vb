' Sends authenticated HTML email, checks and resolves UNC paths, fetches remote text over HTTP and
' escapes quotes for SQL text, all as shared helpers on the partial GlobalLibraryDLL class. Every
' function reports failure through a sentinel result (False or an empty string) and catches
' exceptions rather than letting them reach the caller. Input checks are delegated to validators
' elsewhere in the class, such as IsEmailAddressValid, IsFilePathValid and IsHostnameValid.
' GetFullServerFilePathForUNCPath calls IsUNCPathValid both on its input and on each share it
' reads from "net use". The only shared state touched is the static SmtpMail.SmtpServer, which the
' mail sender sets and uses inside a lock.
Imports System.IO
Imports System.Web.Mail
Imports System.Net

Partial Public Class GlobalLibraryDLL

    ''' <summary>
    ''' Returns True only when every input passes validation, every attachment is attached and
    ''' SmtpMail.Send completes without throwing. Any failed check or exception yields False, so the
    ''' caller cannot tell which step failed. The nesting runs through To, From, Reply-To, subject,
    ''' body, importance, SMTP server, attachments, username and password in that order. Each Else
    ''' branch sets False, and ReturnValue stays False until the send succeeds.
    ''' </summary>
    Public Shared Function SendAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        ' Defaults to False, so any path that never reaches a successful send returns False.
        Dim ReturnValue As Boolean = False

        ' In VB a String compared with Nothing is treated as "", so this rejects both Nothing and
        ' the empty string; the recipient address is required.
        If ReceivedToEmailAddress <> Nothing AndAlso ReceivedToEmailAddress <> "" Then
            If IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                ' Display names use an Is Nothing test instead. Nothing is rejected, but "" is
                ' allowed on the next line and later means the address is used without a display
                ' name.
                If ReceivedToDisplayName Is Nothing = False Then
                    If IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                        If ReceivedFromEmailAddress <> Nothing AndAlso ReceivedFromEmailAddress <> "" Then
                            If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                If ReceivedFromDisplayName Is Nothing = False Then
                                    If IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                        ' Reply-To must not be Nothing but may be "". An empty
                                        ' value passes the check below and makes the message omit
                                        ' the Reply-To header entirely.
                                        If ReceivedReplyToEmailAddress Is Nothing = False Then
                                            If IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                If ReceivedReplyToDisplayName Is Nothing = False Then
                                                    If IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then
                                                        ' Uses Is Nothing rather than comparing with "",
                                                        ' because that comparison would also treat the blank
                                                        ' subject allowed here as missing.
                                                        If ReceivedMessageSubject Is Nothing = False Then 'subject can be a blank string
                                                            ' The body must be non-empty, unlike the subject.
                                                            If ReceivedMessageBodyString <> Nothing AndAlso ReceivedMessageBodyString <> "" Then
                                                                ' Importance is required and is matched after Trim
                                                                ' and ToLower, so " High " is accepted and later
                                                                ' maps to MailPriority.High.
                                                                If ReceivedImportance <> Nothing AndAlso ReceivedImportance <> "" Then
                                                                    ' Any value other than low, normal or high ends the
                                                                    ' call with False before anything is built.
                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                        If ReceivedSMTPServerAddress <> Nothing AndAlso ReceivedSMTPServerAddress <> "" Then

                                                                            ' Decides whether the attachment list is usable
                                                                            ' before any message object is created, so bad
                                                                            ' attachments fail fast without building or sending.
                                                                            Dim AttachmentsOK As Boolean = False

                                                                            ' A Nothing list means "no attachments" and is
                                                                            ' accepted (AttachmentsOK = True below). An
                                                                            ' allocated list must hold at least one entry.
                                                                            If ReceivedAttachmentsArrayList Is Nothing = False Then
                                                                                ' An empty but non-null ArrayList is rejected: Count
                                                                                ' = 0 falls to the Else that sets AttachmentsOK =
                                                                                ' False.
                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                    Dim AttachmentCounter As Integer = 0
                                                                                    Dim AttachmentsProblem As Boolean = False

                                                                                    ' Every item is checked even after a failure because
                                                                                    ' the loop has no early exit. A single bad entry is
                                                                                    ' enough to reject the whole list.
                                                                                    For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                        ' Each entry must be a non-empty path string that
                                                                                        ' passes IsFilePathValid. Its final filename, taken
                                                                                        ' by GetEndFilenameFromCompleteFilePath, must pass
                                                                                        ' IsFilenameValid, and the file must exist on the
                                                                                        ' server.
                                                                                        If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> Nothing AndAlso ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> "" Then
                                                                                            If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = True Then
                                                                                                If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter))) = True Then
                                                                                                    ' The success branch is empty on purpose; only
                                                                                                    ' failures change state, by raising
                                                                                                    ' AttachmentsProblem.
                                                                                                    If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = True Then

                                                                                                    Else
                                                                                                        AttachmentsProblem = True
                                                                                                    End If
                                                                                                Else
                                                                                                    AttachmentsProblem = True
                                                                                                End If
                                                                                            Else
                                                                                                AttachmentsProblem = True
                                                                                            End If
                                                                                        Else
                                                                                            AttachmentsProblem = True
                                                                                        End If
                                                                                    Next

                                                                                    ' Turns the per-item flag into the overall verdict.
                                                                                    ' For example, three paths with the second missing
                                                                                    ' give AttachmentsProblem = True, so AttachmentsOK =
                                                                                    ' False and nothing is sent.
                                                                                    If AttachmentsProblem = True Then
                                                                                        AttachmentsOK = False
                                                                                    Else
                                                                                        AttachmentsOK = True
                                                                                    End If
                                                                                Else
                                                                                    ' An allocated list with zero entries is treated as
                                                                                    ' invalid, not as "no attachments".
                                                                                    AttachmentsOK = False
                                                                                End If
                                                                            Else
                                                                                ' A Nothing list skips attachment checks entirely
                                                                                ' and sending may proceed.
                                                                                AttachmentsOK = True
                                                                            End If

                                                                            If AttachmentsOK = True Then
                                                                                ' Username is mandatory for authenticated SMTP. The
                                                                                ' Nothing comparison and the "" check below both
                                                                                ' reject the empty string.
                                                                                If ReceivedUsername <> Nothing Then

                                                                                    If ReceivedUsername <> "" Then
                                                                                        ' Rejects usernames containing a space, tab, CR, LF
                                                                                        ' or CRLF. For example, "ann smith" fails here and
                                                                                        ' the method returns False.
                                                                                        If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbNewLine) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then
                                                                                            ' The password must also be non-empty, since the CDO
                                                                                            ' fields below always switch authentication on.
                                                                                            If ReceivedPassword <> Nothing Then

                                                                                                If ReceivedPassword <> "" Then
                                                                                                    ' Covers message construction and attachment adding;
                                                                                                    ' any exception in this block makes the method
                                                                                                    ' return False instead of throwing.
                                                                                                    Try
                                                                                                        Dim SMTPMailMessage As New Web.Mail.MailMessage

                                                                                                        If ReceivedToDisplayName <> "" Then
                                                                                                            SMTPMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                        Else
                                                                                                            SMTPMailMessage.To = ReceivedToEmailAddress
                                                                                                        End If

                                                                                                        If ReceivedFromDisplayName <> "" Then
                                                                                                            SMTPMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                        Else
                                                                                                            SMTPMailMessage.From = ReceivedFromEmailAddress
                                                                                                        End If

                                                                                                        ' The Reply-To header is added only when an address
                                                                                                        ' was given; its display name is used only if that
                                                                                                        ' is non-empty as well.
                                                                                                        If ReceivedReplyToEmailAddress <> "" Then
                                                                                                            If ReceivedReplyToDisplayName <> "" Then
                                                                                                                SMTPMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                            Else
                                                                                                                SMTPMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                            End If
                                                                                                        End If

                                                                                                        ' Parses as (Subject = String.Empty) = False, so
                                                                                                        ' Subject is set only for a non-empty string and a
                                                                                                        ' blank subject leaves the property at its default.
                                                                                                        If ReceivedMessageSubject = String.Empty = False Then
                                                                                                            SMTPMailMessage.Subject = ReceivedMessageSubject
                                                                                                        End If

                                                                                                        ' The body is sent as HTML, so the caller must
                                                                                                        ' supply HTML markup rather than plain text.
                                                                                                        SMTPMailMessage.BodyFormat = MailFormat.Html

                                                                                                        ' Repeats the case-insensitive mapping checked
                                                                                                        ' earlier; "low", "normal" and "high" map to the
                                                                                                        ' matching MailPriority values.
                                                                                                        If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                            SMTPMailMessage.Priority = MailPriority.Low
                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                            SMTPMailMessage.Priority = MailPriority.Normal
                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                            SMTPMailMessage.Priority = MailPriority.High
                                                                                                        Else
                                                                                                            SMTPMailMessage.Priority = MailPriority.Normal
                                                                                                        End If

                                                                                                        ' The caller's body is wrapped with two CRLF pairs
                                                                                                        ' before and after. In an HTML body these are
                                                                                                        ' whitespace only and add no visible blank lines.
                                                                                                        SMTPMailMessage.Body = vbNewLine & vbNewLine & ReceivedMessageBodyString & vbNewLine & vbNewLine

                                                                                                        ' These CDO configuration fields make the SMTP send
                                                                                                        ' authenticate. A smtpauthenticate value of "1"
                                                                                                        ' selects basic authentication with the username and
                                                                                                        ' password set next.
                                                                                                        SMTPMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                                                                                                        SMTPMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                        SMTPMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                        ' Attachments are checked again at add time because
                                                                                                        ' files may have changed since the earlier check,
                                                                                                        ' and the MailAttachment constructor itself may
                                                                                                        ' throw.
                                                                                                        Dim AttachmentsAdded As Boolean = False

                                                                                                        ' Mirrors the earlier rules: Nothing means no
                                                                                                        ' attachments and is acceptable, while an empty list
                                                                                                        ' is not.
                                                                                                        If ReceivedAttachmentsArrayList Is Nothing = False Then
                                                                                                            If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                                Dim AttachmentCounter As Integer = 0
                                                                                                                Dim AttachmentsProblem As Boolean = False

                                                                                                                ' Each entry is checked again in full before it is
                                                                                                                ' added. A failure flags the problem but does not
                                                                                                                ' stop the loop, so later valid files are still
                                                                                                                ' attached to a message that will not be sent.
                                                                                                                For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                    If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> Nothing AndAlso ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> "" Then
                                                                                                                        If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = True Then
                                                                                                                            If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter))) = True Then
                                                                                                                                If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = True Then
                                                                                                                                    ' A failing MailAttachment constructor is caught per
                                                                                                                                    ' item, so one unreadable file marks a problem
                                                                                                                                    ' instead of aborting the outer Try.
                                                                                                                                    Try
                                                                                                                                        SMTPMailMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList.Item(AttachmentCounter)))
                                                                                                                                    Catch ex As Exception
                                                                                                                                        AttachmentsProblem = True
                                                                                                                                    End Try
                                                                                                                                Else
                                                                                                                                    AttachmentsProblem = True
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                AttachmentsProblem = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            AttachmentsProblem = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        AttachmentsProblem = True
                                                                                                                    End If
                                                                                                                Next

                                                                                                                ' Any single failure blocks sending. For example,
                                                                                                                ' with two files where the second fails to attach,
                                                                                                                ' AttachmentsAdded = False and the method returns
                                                                                                                ' False.
                                                                                                                If AttachmentsProblem = True Then
                                                                                                                    AttachmentsAdded = False
                                                                                                                Else
                                                                                                                    AttachmentsAdded = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' Unreachable in practice for an empty list, because
                                                                                                                ' that case already failed the earlier check; it
                                                                                                                ' still keeps the rule that an empty list never
                                                                                                                ' sends.
                                                                                                                AttachmentsAdded = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' No attachment list at all is valid, so the message
                                                                                                            ' is sent without attachments.
                                                                                                            AttachmentsAdded = True
                                                                                                        End If

                                                                                                        If AttachmentsAdded = True Then
                                                                                                            Try
                                                                                                                ' SmtpMail.SmtpServer is a shared static setting.
                                                                                                                ' The lock keeps the server assignment and the Send
                                                                                                                ' together, so another caller locking the same type
                                                                                                                ' cannot switch servers in between.
                                                                                                                SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                                    SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                    SmtpMail.Send(SMTPMailMessage)
                                                                                                                End SyncLock
                                                                                                                ' Set only after Send returns without an exception,
                                                                                                                ' which is the sole path to True in this method.
                                                                                                                ReturnValue = True
                                                                                                            Catch ex As Exception
                                                                                                                ' Send failures, such as a refused connection or
                                                                                                                ' rejected credentials, are swallowed here and
                                                                                                                ' reported only as False.
                                                                                                                ReturnValue = False
                                                                                                            End Try
                                                                                                        Else
                                                                                                            ReturnValue = False
                                                                                                        End If

                                                                                                    Catch ex As Exception
                                                                                                        ' Catches exceptions from building the message, for
                                                                                                        ' example from setting headers or fields.
                                                                                                        ReturnValue = False
                                                                                                    End Try
                                                                                                Else
                                                                                                    ReturnValue = False
                                                                                                End If
                                                                                            Else
                                                                                                ReturnValue = False
                                                                                            End If
                                                                                        Else
                                                                                            ReturnValue = False
                                                                                        End If
                                                                                    Else
                                                                                        ReturnValue = False
                                                                                    End If
                                                                                Else
                                                                                    ReturnValue = False
                                                                                End If
                                                                            Else
                                                                                ReturnValue = False
                                                                            End If
                                                                        Else
                                                                            ReturnValue = False
                                                                        End If
                                                                    Else
                                                                        ReturnValue = False
                                                                    End If
                                                                Else
                                                                    ReturnValue = False
                                                                End If
                                                            Else
                                                                ReturnValue = False
                                                            End If
                                                        Else
                                                            ReturnValue = False
                                                        End If
                                                    Else
                                                        ReturnValue = False
                                                    End If
                                                Else
                                                    ReturnValue = False
                                                End If
                                            Else
                                                ReturnValue = False
                                            End If
                                        Else
                                            ReturnValue = False
                                        End If
                                    Else
                                        ReturnValue = False
                                    End If
                                Else
                                    ReturnValue = False
                                End If
                            Else
                                ReturnValue = False
                            End If
                        Else
                            ReturnValue = False
                        End If
                    Else
                        ReturnValue = False
                    End If
                Else
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ReturnValue = False
        End If

        ' Single exit point; ReturnValue has been set on every branch above.
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Accepts "\\host" or "\\host\dir\...", where the first segment is a hostname, IP address or
    ''' domain name and every later segment passes IsDirectoryNameValid. For example,
    ''' "\\srv\share\web\" is stripped to "srv\share\web" and split into "srv", "share" and "web",
    ''' each checked in turn. ReceivedUNCPath is passed ByVal, so trimming it here does not affect
    ''' the caller.
    ''' </summary>
    Public Shared Function IsUNCPathValid(ByVal ReceivedUNCPath As String) As Boolean

        ' Starts True and is cleared by any failed check, so one bad segment makes the whole path
        ' invalid even though checking continues.
        Dim ReturnValue As Boolean = True
        Dim ArrayOfDirectoryNames As String()

        ' Nothing and "" are both rejected; in VB a Nothing string compares equal to "".
        If ReceivedUNCPath <> Nothing AndAlso ReceivedUNCPath <> "" Then
            ' Needs at least the two leading backslashes plus one more character, so "\\" alone is
            ' rejected.
            If ReceivedUNCPath.Length >= 3 Then
                ' Only paths starting with exactly "\\" go on. The prefix is removed, so "\\srv\a"
                ' becomes "srv\a" for the checks below.
                If ReceivedUNCPath.Substring(0, 2) = "\\" Then
                    ReceivedUNCPath = ReceivedUNCPath.Substring(2, ReceivedUNCPath.Length - 2)

                    ' Uses the shortened string, so the minimum length of 3 above guarantees at
                    ' least one character remains here.
                    If ReceivedUNCPath.Substring(ReceivedUNCPath.Length - 1, 1) = "\" Then
                        ReceivedUNCPath = ReceivedUNCPath.Substring(0, ReceivedUNCPath.Length - 1) 'also remove a trailing backslash
                    End If

                    ' Catches input such as "\\\", which after removing the prefix and the
                    ' trailing backslash leaves an empty string.
                    If ReceivedUNCPath <> Nothing AndAlso ReceivedUNCPath <> "" Then

                        ' Drive colons and forward slashes are not allowed anywhere, so
                        ' "\\srv\c:\x" and "\\srv/x" both fail.
                        If ReceivedUNCPath.IndexOf(":") = -1 And ReceivedUNCPath.IndexOf("/") = -1 Then
                            ' A backslash right after the removed prefix means the input began
                            ' with three or more backslashes, which leaves no host segment.
                            If ReceivedUNCPath.Substring(0, 1) = "\" Then
                                ReturnValue = False
                            Else
                                ' With no further backslash the remainder is only the server name,
                                ' which must be a hostname, IP address or domain name.
                                If ReceivedUNCPath.IndexOf("\") = -1 Then
                                    'NOT CONTAIN ANY "\"
                                    If IsHostnameValid(ReceivedUNCPath) = True Or IsIPAddressValid(ReceivedUNCPath) = True Or IsDomainNameValid(ReceivedUNCPath) = True Then

                                    Else
                                        ReturnValue = False
                                    End If
                                Else
                                    'CONTAINS ONE OR MORE "\"
                                    ArrayOfDirectoryNames = ReceivedUNCPath.Split("\".ToCharArray)
                                    ' Split always returns at least one element, so the Else below
                                    ' only covers an impossible empty result. Doubled backslashes
                                    ' produce empty segments, which are passed to
                                    ' IsDirectoryNameValid like any other segment.
                                    If ArrayOfDirectoryNames.Length > 0 Then
                                        Dim DirectoryNameCounter As Integer = 0

                                        For DirectoryNameCounter = 0 To ArrayOfDirectoryNames.Length - 1
                                            ' Segment 0 is the server and uses the host rules; all
                                            ' later segments, including the share, use the
                                            ' directory-name rules.
                                            If DirectoryNameCounter = 0 Then
                                                If IsHostnameValid(ArrayOfDirectoryNames(DirectoryNameCounter)) = True Or IsIPAddressValid(ArrayOfDirectoryNames(DirectoryNameCounter)) = True Or IsDomainNameValid(ArrayOfDirectoryNames(DirectoryNameCounter)) = True Then

                                                Else
                                                    ReturnValue = False
                                                End If
                                            Else
                                                If IsDirectoryNameValid(ArrayOfDirectoryNames(DirectoryNameCounter)) = True Then

                                                Else
                                                    ReturnValue = False
                                                End If
                                            End If
                                        Next
                                    Else
                                        ReturnValue = False
                                    End If
                                End If
                            End If
                        Else
                            ReturnValue = False
                        End If
                    Else
                        ReturnValue = False
                    End If
                Else
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ReturnValue = False
        End If

        ' True only if every stage and every segment passed.
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Converts a UNC path into the equivalent local path through the drive mappings listed by "net
    ''' use". For example, a mapping "Z:" to "\\srv\share" turns "\\srv\share\websites\" into
    ''' "Z:\websites\". Returns "" when the input is invalid, the command fails or lists nothing, or
    ''' no listed share matches.
    ''' </summary>
    Public Shared Function GetFullServerFilePathForUNCPath(ByVal ReceivedUNCFilePath As String) As String

        ' "" is the sentinel for "no mapping found"; the matching loop also uses it to detect its
        ' first match.
        Dim ReturnValue As String = ""
        Dim UsedConnectionsListString As String = ""

        ' Input must be non-empty and pass IsUNCPathValid before an external process is started.
        If ReceivedUNCFilePath <> Nothing AndAlso ReceivedUNCFilePath <> "" Then
            'Eg. \\localhost\c$\websites\
            If GlobalLibraryDLL.IsUNCPathValid(ReceivedUNCFilePath) = True Then

                ' Runs "net use" hidden with stdout captured. A failure to start it, for example
                ' when net.exe cannot be found, leaves the output empty, and the method returns
                ' "".
                Try
                    Dim NETProcess As New Process

                    NETProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    NETProcess.StartInfo.CreateNoWindow = True
                    NETProcess.StartInfo.UseShellExecute = False
                    ' RedirectStandardOutput requires UseShellExecute = False, as set above.
                    NETProcess.StartInfo.RedirectStandardOutput = True
                    NETProcess.StartInfo.FileName = "net.exe"
                    NETProcess.StartInfo.Arguments = "use"
                    NETProcess.Start()
                    ' Reads all output before WaitForExit, so a full output pipe cannot block the
                    ' child while this thread waits for it to exit.
                    UsedConnectionsListString = NETProcess.StandardOutput.ReadToEnd
                    NETProcess.WaitForExit()
                    NETProcess.Dispose()
                Catch ex As Exception
                    UsedConnectionsListString = ""
                End Try

                ' Empty output, whether from an exception or from the command, ends the method
                ' with "".
                If UsedConnectionsListString <> Nothing AndAlso UsedConnectionsListString <> "" Then
                    ' This phrase in the output means no connections are mapped, so there is
                    ' nothing to resolve and "" is returned.
                    If UsedConnectionsListString.ToLower.IndexOf("there are no entries in the list") = -1 Then

                        Dim ArrayOfUsedConnectionTags As String()
                        Dim Counter As Integer = 0
                        Dim RecordsStarted As Boolean = False

                        ' Splits on CR; the loop below removes any CR or LF left in each piece,
                        ' such as the LF that follows each CR in CRLF output.
                        ArrayOfUsedConnectionTags = UsedConnectionsListString.Split(vbCr)

                        If ArrayOfUsedConnectionTags.Length > 0 Then
                            UsedConnectionsListString = ""
                            RecordsStarted = False

                            ' Removes line-ending characters so each element is only the visible
                            ' text of one output line.
                            For Counter = 0 To ArrayOfUsedConnectionTags.Length - 1
                                ArrayOfUsedConnectionTags(Counter) = Replace(ArrayOfUsedConnectionTags(Counter), vbCr, "")
                                ArrayOfUsedConnectionTags(Counter) = Replace(ArrayOfUsedConnectionTags(Counter), vbLf, "")
                            Next

                            ' Rebuilds the listing as one record per line: header lines up to the
                            ' dashed separator are skipped, blank lines and the completion message
                            ' are dropped.
                            For Counter = 0 To ArrayOfUsedConnectionTags.Length - 1
                                ' This test runs before the separator check below. As a result the
                                ' separator line itself is never copied, and copying starts on the
                                ' following line.
                                If RecordsStarted = True Then
                                    If ArrayOfUsedConnectionTags(Counter) <> "" Then
                                        If ArrayOfUsedConnectionTags(Counter).ToLower <> "the command completed successfully." Then
                                            If UsedConnectionsListString <> "" Then
                                                ' A line starting with a space continues the
                                                ' previous record, so it is appended without a line
                                                ' break. Any other line starts a new record,
                                                ' preceded by CRLF unless it is the first one.
                                                If ArrayOfUsedConnectionTags(Counter).Substring(0, 1) <> " " Then
                                                    UsedConnectionsListString = UsedConnectionsListString & vbNewLine
                                                End If
                                            End If
                                            UsedConnectionsListString = UsedConnectionsListString & ArrayOfUsedConnectionTags(Counter)
                                        End If
                                    End If
                                End If
                                ' A line made only of dashes, such as "-------", is the table
                                ' separator; only the lines after it are treated as connection
                                ' records.
                                If RecordsStarted = False Then
                                    If ArrayOfUsedConnectionTags(Counter) <> Nothing Then
                                        If ArrayOfUsedConnectionTags(Counter) <> "" Then
                                            ' Removing every "-" leaves "" only when the line had
                                            ' nothing but dashes.
                                            If Replace(ArrayOfUsedConnectionTags(Counter), "-", "") = "" Then
                                                RecordsStarted = True
                                            End If
                                        End If
                                    End If
                                End If
                            Next

                            ArrayOfUsedConnectionTags = Nothing
                            ' Splits the joined text back into records, one per connection, with
                            ' continuation lines now merged into their parent.
                            ArrayOfUsedConnectionTags = UsedConnectionsListString.Split(vbCr)

                            For Counter = 0 To ArrayOfUsedConnectionTags.Length - 1
                                ArrayOfUsedConnectionTags(Counter) = Replace(ArrayOfUsedConnectionTags(Counter), vbCr, "")
                                ArrayOfUsedConnectionTags(Counter) = Replace(ArrayOfUsedConnectionTags(Counter), vbLf, "")
                            Next

                            ' Each record is reduced to "<drive>: <UNC path>" by removing the
                            ' trailing provider name and the leading "OK" status. Records with any
                            ' other status never match the "ok" test below and are skipped.
                            For Counter = 0 To ArrayOfUsedConnectionTags.Length - 1
                                ' Length must exceed 25 so the last 25 characters can be taken
                                ' safely and compared with the 25-character provider name the code
                                ' checks for.
                                If ArrayOfUsedConnectionTags(Counter).Length > 25 Then
                                    If ArrayOfUsedConnectionTags(Counter).ToLower.Substring(ArrayOfUsedConnectionTags(Counter).Length - 25, 25) = "microsoft windows network" Then
                                        ArrayOfUsedConnectionTags(Counter) = ArrayOfUsedConnectionTags(Counter).Substring(0, ArrayOfUsedConnectionTags(Counter).Length - 25)
                                        ArrayOfUsedConnectionTags(Counter) = ArrayOfUsedConnectionTags(Counter).Trim
                                    End If
                                End If
                                ' Only records whose status column reads "OK", compared
                                ' case-insensitively, go on to the mapping step.
                                If ArrayOfUsedConnectionTags(Counter).Length > 2 Then
                                    If ArrayOfUsedConnectionTags(Counter).ToLower.Substring(0, 2) = "ok" Then
                                        ArrayOfUsedConnectionTags(Counter) = ArrayOfUsedConnectionTags(Counter).Substring(2, ArrayOfUsedConnectionTags(Counter).Length - 2)
                                        ArrayOfUsedConnectionTags(Counter) = ArrayOfUsedConnectionTags(Counter).Trim
                                        ' A length above 3 guarantees indexes 0 to 2 exist for the
                                        ' drive letter, colon and following space checks.
                                        If ArrayOfUsedConnectionTags(Counter).Length > 3 Then
                                            If GlobalLibraryDLL.IsCharacterAnAlphaCharacter(ArrayOfUsedConnectionTags(Counter).Substring(0, 1)) = True Then
                                                If ArrayOfUsedConnectionTags(Counter).Substring(1, 1) = ":" Then
                                                    If ArrayOfUsedConnectionTags(Counter).Substring(2, 1) = " " Then
                                                        ' Uppercase drive such as "Z:", taken from the first
                                                        ' two characters of a record like "Z:
                                                        ' \\srv\share".
                                                        Dim LocalFilePath As String = ArrayOfUsedConnectionTags(Counter).ToUpper.Substring(0, 2)
                                                        ' The rest after the drive, trimmed, is the remote
                                                        ' share, for example "\\srv\share"; records without
                                                        ' a drive letter (UNC-only connections) never reach
                                                        ' this point.
                                                        Dim UNCFilePath As String = ArrayOfUsedConnectionTags(Counter).Substring(2, ArrayOfUsedConnectionTags(Counter).Length - 2).Trim
                                                        If LocalFilePath <> Nothing AndAlso LocalFilePath <> "" Then
                                                            If GlobalLibraryDLL.IsFilePathValid(LocalFilePath) = True Then
                                                                If UNCFilePath <> Nothing AndAlso UNCFilePath <> "" Then
                                                                    If GlobalLibraryDLL.IsUNCPathValid(UNCFilePath) = True Then
                                                                        ' The share must begin the path and end at a backslash or at its end.
                                                                        If (ReceivedUNCFilePath & "\").ToLower.StartsWith(UNCFilePath.ToLower & "\") Then
                                                                            ' First match: the drive replaces the share prefix.
                                                                            ' For example, "\\srv\share\web" with share
                                                                            ' "\\srv\share" and drive "Z:" gives "Z:\web".
                                                                            If ReturnValue = "" Then
                                                                                ReturnValue = LocalFilePath & ReceivedUNCFilePath.Substring(UNCFilePath.Length, ReceivedUNCFilePath.Length - UNCFilePath.Length)
                                                                            Else
                                                                                ' When several shares match, the shortest result
                                                                                ' wins, which is the one from the longest matching
                                                                                ' share. For example, "Y:" on "\\srv\share\web"
                                                                                ' beats "Z:" on "\\srv\share" for
                                                                                ' "\\srv\share\web\x", giving "Y:\x" instead of
                                                                                ' "Z:\web\x".
                                                                                If (LocalFilePath & ReceivedUNCFilePath.Substring(UNCFilePath.Length, ReceivedUNCFilePath.Length - UNCFilePath.Length)).Length < ReturnValue.Length Then
                                                                                    ReturnValue = LocalFilePath & ReceivedUNCFilePath.Substring(UNCFilePath.Length, ReceivedUNCFilePath.Length - UNCFilePath.Length)
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Else
                            ReturnValue = ""
                        End If
                    Else
                        ReturnValue = ""
                    End If
                Else
                    ReturnValue = ""
                End If

            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If

        ' "" means no usable mapping; otherwise a drive-letter path that keeps the input's
        ' remaining segments and any trailing backslash.
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Downloads the resource at ReceivedURL and returns its body as a string, or "" on any
    ''' failure. An empty result therefore cannot be told apart from a resource whose body really is
    ''' empty.
    ''' </summary>
    Public Shared Function GetRemoteFile_A_InStringFormatUsingUsername_B_AndPassword_C(ByVal ReceivedURL As String, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As String

        ' Stays "" unless a 200 "OK" response is read completely.
        Dim ReturnedFile As String = ""

        If ReceivedURL <> Nothing AndAlso ReceivedURL <> "" Then
            ' The URL must pass IsURLValid before any request is created.
            If GlobalLibraryDLL.IsURLValid(ReceivedURL) = True Then
                Try
                    Dim ThisHttpWebRequest As HttpWebRequest
                    Dim ThisHttpWebResponse As HttpWebResponse
                    Dim ThisStream As Stream
                    Dim ThisStreamReader As StreamReader
                    Dim ThisHttpStatusCode As Integer
                    Dim ThisHttpStatusDesc As String

                    ' The result is assigned to an HttpWebRequest variable, so a URL whose scheme
                    ' creates another request type throws here, is caught by the outer Try, and
                    ' yields "".
                    ThisHttpWebRequest = WebRequest.Create(ReceivedURL)

                    ' Timeout is in milliseconds, so 10000 gives the request 10 seconds before
                    ' GetResponse throws.
                    ThisHttpWebRequest.Timeout = 10000

                    ' Credentials are attached only when both username and password are non-empty.
                    ' Otherwise the request is sent without credentials, and a server that
                    ' requires them leads to "".
                    If ReceivedUsername Is Nothing = False AndAlso ReceivedUsername <> "" Then
                        If ReceivedPassword Is Nothing = False AndAlso ReceivedPassword <> "" Then
                            ThisHttpWebRequest.PreAuthenticate = True
                            ThisHttpWebRequest.Credentials = New NetworkCredential(ReceivedUsername, ReceivedPassword)
                        End If
                    End If

                    ' Accepts any content type and asks for a persistent connection.
                    ThisHttpWebRequest.Accept = "*/*"
                    ThisHttpWebRequest.Connection = "KeepAlive"
                    ThisHttpWebRequest.KeepAlive = True

                    ThisHttpWebRequest.UserAgent = "Mozilla/5.0 (compatible; MSIE 9.0; Windows NT 6.1; WOW64; Trident/5.0)"

                    ThisHttpStatusCode = 0
                    ThisHttpStatusDesc = ""

                    ' GetResponse throws a WebException for error statuses such as 404 or 401 as
                    ' well as for network failures. Every such case is recorded as 500 "error",
                    ' which sends the code to the empty-result path.
                    Try
                        ThisHttpWebResponse = ThisHttpWebRequest.GetResponse
                        ThisHttpStatusCode = ThisHttpWebResponse.StatusCode
                        ThisHttpStatusDesc = ThisHttpWebResponse.StatusDescription.ToString
                    Catch ex2 As Exception
                        ' These are local sentinel values and do not reflect the server's actual
                        ' reply.
                        ThisHttpStatusCode = 500
                        ThisHttpStatusDesc = "error"
                        ReturnedFile = ""
                    End Try

                    ' Only status 200 whose description reads "ok" case-insensitively is read. A
                    ' 200 with a different reason phrase is closed and returns "".
                    If ThisHttpStatusCode = 200 Then
                        If ThisHttpStatusDesc.ToString.ToLower = "ok" Then
                            Try
                                ThisStream = ThisHttpWebResponse.GetResponseStream
                                ' StreamReader reads with its default encoding, UTF-8 with
                                ' byte-order-mark detection, and does not take the charset from
                                ' the response headers.
                                ThisStreamReader = New StreamReader(ThisStream)
                                ReturnedFile = ThisStreamReader.ReadToEnd
                            Catch ex2 As Exception
                                ThisStreamReader.Close()
                                ThisStream.Close()
                                ThisHttpWebResponse.Close()
                                ReturnedFile = ""
                            End Try
                            ThisStreamReader.Close()
                            ThisStream.Close()
                            ThisHttpWebResponse.Close()
                        Else
                            ThisHttpWebResponse.Close()
                            ReturnedFile = ""
                        End If
                    Else
                        ' ThisHttpWebResponse is still Nothing when GetResponse threw, hence the
                        ' guard before Close.
                        If ThisHttpWebResponse IsNot Nothing Then ThisHttpWebResponse.Close()
                        ReturnedFile = ""
                    End If
                Catch ex As Exception
                    ' Any other exception, such as a failed cast or an invalid request setting,
                    ' also collapses to "".
                    ReturnedFile = ""
                End Try
            Else
                ReturnedFile = ""
            End If
        Else
            ReturnedFile = ""
        End If

        Return ReturnedFile

    End Function

    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a quoted SQL string literal, for
    ''' example "O'Neil" becomes "O''Neil".
    ''' </summary>
    Public Shared Function SQLDoubleQuote(ByVal ReceivedString As String) As String

        Dim ReturnValue As String = ""

        ' Nothing and "" both return "", so the caller never receives Nothing.
        If ReceivedString <> Nothing AndAlso ReceivedString <> "" Then
            ' Uses VB's Replace, which swaps every occurrence, so "it's Bob's" becomes "it''s
            ' Bob''s".
            ReturnValue = Replace(ReceivedString, "'", "''")
        Else
            ReturnValue = ""
        End If

        Return ReturnValue

    End Function

End Class
