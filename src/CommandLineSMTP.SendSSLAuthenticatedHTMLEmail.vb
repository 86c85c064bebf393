Option Explicit On
Option Infer Off
Imports System
Imports System.Web.Mail
Imports System.Math
Imports System.Collections
Imports System.DirectoryServices
Partial Module CommandLineSMTP
    ''' <summary>
    ''' Sends one HTML message to a single recipient through an authenticated SSL SMTP server. It
    ''' returns True only when SmtpMail.Send completes without an exception. Inputs are checked in
    ''' order: recipient, sender, reply-to, subject, body, importance, server, attachments,
    ''' username, password. The first check that fails returns False and sets no error text. Display
    ''' names, the reply-to address and the subject may be "", but none may be Nothing.
    ''' </summary>
    Private Function CLSMTPSendSSLAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean
        ' Starts as False, and only a completed Send sets it to True. Every other path leaves it
        ' False.
        Dim ReturnStatus As Boolean = False
        ' For Strings, `<> Nothing` treats Nothing as "", so a null address and an empty address
        ' are both rejected here.
        If ReceivedToEmailAddress <> Nothing Then
            ' Reaching this test means the recipient address already has at least one character.
            ' The sender, body, importance, server, username and password use the same two-step
            ' pattern of a Nothing test followed by an "" test.
            If ReceivedToEmailAddress <> "" Then
                ' Whatever IsEmailAddressValid rejects fails the recipient here. That outcome is
                ' handled by the outermost Else near the end of the ladder, which returns False
                ' and leaves GlobalServerResponseString as it was.
                If GlobalLibraryDLL.IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    ' IsNot tests the reference, unlike `<>`. A null display name is rejected,
                    ' while "" passes and means "no display name". Without this test, a null would
                    ' pass the `= ""` check below, because VB compares Nothing with a string as
                    ' "".
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' Or evaluates both sides, so IsForenameSurnameValid is called even when
                        ' the name is "". The "" side alone makes the test pass, so for a
                        ' non-empty name only the validator's answer counts. For example, ""
                        ' always passes, while a non-empty name the validator rejects fails the
                        ' whole send.
                        If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                            ' The sender address goes through the same three steps as the
                            ' recipient: it must not be Nothing or "", and then it must pass
                            ' IsEmailAddressValid.
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        ' The sender display name follows the recipient-name rule.
                                        ' Nothing fails, and "" is allowed and later means the
                                        ' bare address is used in From.
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            ' As with the recipient name, Or calls the validator
                                            ' even on "", but "" is accepted whatever it returns.
                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                                ' The Reply-To address may be "" to mean no Reply-To
                                                ' header, but it may not be Nothing.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        ' A Reply-To display name is only used when a
                                                        ' Reply-To address is also given. A name with an
                                                        ' empty address is accepted and then ignored.
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' The reply-to name is validated even when the
                                                            ' reply-to address is "". A non-empty name that
                                                            ' IsForenameSurnameValid rejects therefore refuses
                                                            ' the send, although that name would never be
                                                            ' written into a header.
                                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then
                                                                ' The subject may be empty but not Nothing. An empty
                                                                ' subject leaves Subject unset.
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        ' No trimming is done on the body, so a body made
                                                                        ' only of spaces or line breaks passes this test and
                                                                        ' is sent.
                                                                        If ReceivedMessageBodyString <> "" Then
                                                                            If ReceivedImportance <> Nothing Then
                                                                                ' A whitespace-only value such as "   " passes this
                                                                                ' test, but it then fails the next test, because
                                                                                ' trimming leaves "", which matches none of the
                                                                                ' three accepted words.
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Matching is on the trimmed, lower-cased text, so "
                                                                                    ' High " and "LOW" are accepted. Any other word is
                                                                                    ' rejected here rather than mapped to a default.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        ' Only emptiness is checked for the server. Its
                                                                                        ' format is not examined here, so an unreachable or
                                                                                        ' malformed server shows up only as an exception
                                                                                        ' from Send, which the inner Catch turns into
                                                                                        ' response text.
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            If ReceivedSMTPServerAddress <> "" Then
                                                                                                ' Every branch of the block below assigns this flag.
                                                                                                ' After the block it holds the result of the first
                                                                                                ' attachment pass: True for Nothing or for a
                                                                                                ' non-empty list whose entries all passed.
                                                                                                Dim AttachmentsOK As Boolean = False
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    ' An empty list is treated as a failure, not as "no
                                                                                                    ' attachments". Callers with nothing to attach must
                                                                                                    ' pass Nothing, or the whole send is refused.
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                        ' The For statement overwrites the initial 0 and
                                                                                                        ' walks indexes 0 through Count - 1. Count is at
                                                                                                        ' least 1 here, so the loop body runs at least once.
                                                                                                        Dim AttachmentCounter As Integer = 0
                                                                                                        ' The flag is set on the first bad entry and is
                                                                                                        ' never reset. For example, with three paths where
                                                                                                        ' only the second file is missing, the flag ends
                                                                                                        ' True and AttachmentsOK becomes False.
                                                                                                        Dim ValidatorFailure As Boolean = False
                                                                                                        ' The loop has no early exit. Every entry is
                                                                                                        ' checked, and a single bad entry fails the whole
                                                                                                        ' list.
                                                                                                        For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            ' Entries are Object values read back as strings, so
                                                                                                            ' each one must be a string path. A Nothing or empty
                                                                                                            ' entry fails the list.
                                                                                                            If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> Nothing Then
                                                                                                                ' An entry that reaches this test is compared as a
                                                                                                                ' string. A non-empty entry goes on to the path
                                                                                                                ' check below.
                                                                                                                If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> "" Then
                                                                                                                    If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = True Then
                                                                                                                        ' Both the full path and the filename part must pass
                                                                                                                        ' their own checks before the file's existence is
                                                                                                                        ' tested.
                                                                                                                        If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter))) = True Then
                                                                                                                            ' Existence is checked against the full path as
                                                                                                                            ' given. A relative path depends on the current
                                                                                                                            ' directory of the running process.
                                                                                                                            If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = False Then
                                                                                                                                ' A missing file only sets the flag, and the loop
                                                                                                                                ' moves on to the next entry. Every later entry is
                                                                                                                                ' still checked, but the outcome cannot change back.
                                                                                                                                ValidatorFailure = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' The filename part was rejected, so the entry
                                                                                                                            ' fails.
                                                                                                                            ValidatorFailure = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' The full path was rejected, so the entry fails
                                                                                                                        ' without any existence test.
                                                                                                                        ValidatorFailure = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' The entry is "", which fails the list even when
                                                                                                                    ' every other entry is a good path.
                                                                                                                    ValidatorFailure = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' The entry is Nothing. For example, a list holding
                                                                                                                ' one good path and one Nothing is refused as a
                                                                                                                ' whole.
                                                                                                                ValidatorFailure = True
                                                                                                            End If
                                                                                                        Next
                                                                                                        ' The flag is turned into the list result here. One
                                                                                                        ' failed entry among any number of good ones gives
                                                                                                        ' False.
                                                                                                        If ValidatorFailure = True Then
                                                                                                            ' Some entry failed, so the first pass refuses the
                                                                                                            ' attachments.
                                                                                                            AttachmentsOK = False
                                                                                                        Else
                                                                                                            ' Every entry passed all four checks, so the first
                                                                                                            ' pass accepts the list.
                                                                                                            AttachmentsOK = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' A non-null list with zero entries reaches this
                                                                                                        ' branch and refuses the send, so an empty list
                                                                                                        ' differs from Nothing.
                                                                                                        AttachmentsOK = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' Nothing means the message has no attachments,
                                                                                                    ' which is valid.
                                                                                                    AttachmentsOK = True
                                                                                                End If
                                                                                                If AttachmentsOK = True Then
                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        If ReceivedUsername <> "" Then
                                                                                                            ' The username may not contain a space, tab, CR or
                                                                                                            ' LF anywhere in it. The password is only checked
                                                                                                            ' for being non-empty.
                                                                                                            If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then
                                                                                                                ' Unlike the username, the password may contain
                                                                                                                ' spaces, tabs or line breaks. Only Nothing and ""
                                                                                                                ' are refused, so a password of a single space is
                                                                                                                ' accepted.
                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    If ReceivedPassword <> "" Then
                                                                                                                        Try
                                                                                                                            Dim SendSMTPMailMessageObject As Web.Mail.MailMessage
                                                                                                                            ' A fresh MailMessage is created on each call, so no
                                                                                                                            ' recipients, headers, fields or attachments carry
                                                                                                                            ' over from an earlier send.
                                                                                                                            SendSMTPMailMessageObject = New Web.Mail.MailMessage
                                                                                                                            ' For example, a display name "Support" with an
                                                                                                                            ' address gives To as "Support <address>". With a
                                                                                                                            ' blank name, the bare address is used. The name is
                                                                                                                            ' inserted exactly as it passed validation.
                                                                                                                            If ReceivedToDisplayName <> "" Then
                                                                                                                                SendSMTPMailMessageObject.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                SendSMTPMailMessageObject.To = ReceivedToEmailAddress
                                                                                                                            End If
                                                                                                                            ' From is formatted with the same "Name <address>"
                                                                                                                            ' rule as To, using the sender's name and address.
                                                                                                                            If ReceivedFromDisplayName <> "" Then
                                                                                                                                SendSMTPMailMessageObject.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                SendSMTPMailMessageObject.From = ReceivedFromEmailAddress
                                                                                                                            End If
                                                                                                                            ' The Reply-To header is only added when an address
                                                                                                                            ' was given. An empty address leaves replies going
                                                                                                                            ' to the From address.
                                                                                                                            If ReceivedReplyToEmailAddress <> "" Then
                                                                                                                                ' With a reply-to address present, a non-empty
                                                                                                                                ' reply-to name gives the "Name <address>" form, and
                                                                                                                                ' a blank name gives just the address.
                                                                                                                                If ReceivedReplyToDisplayName <> "" Then
                                                                                                                                    SendSMTPMailMessageObject.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    ' The bare reply-to address is written when no
                                                                                                                                    ' reply-to name was given.
                                                                                                                                    SendSMTPMailMessageObject.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                            ' The X-Mailer header is added to every message,
                                                                                                                            ' whatever the other inputs are. It names the
                                                                                                                            ' sending program in the message headers.
                                                                                                                            SendSMTPMailMessageObject.Headers.Add("X-Mailer", "Command Line SMTP - www.mailer-tool.example")
                                                                                                                            If ReceivedMessageSubject <> "" Then
                                                                                                                                ' Subject is only assigned for non-empty text, so an
                                                                                                                                ' empty subject leaves the property at its default.
                                                                                                                                SendSMTPMailMessageObject.Subject = ReceivedMessageSubject
                                                                                                                            End If
                                                                                                                            ' The body is always sent as HTML. There is no
                                                                                                                            ' plain-text option in this path.
                                                                                                                            SendSMTPMailMessageObject.BodyFormat = System.Web.Mail.MailFormat.Html
                                                                                                                            ' The trimmed, lower-cased importance is recomputed
                                                                                                                            ' for each comparison. Here it can only be "low",
                                                                                                                            ' "normal" or "high", because of the earlier check.
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                ' The word "low" maps to MailPriority.Low.
                                                                                                                                SendSMTPMailMessageObject.Priority = System.Web.Mail.MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                ' The word "normal" maps to MailPriority.Normal.
                                                                                                                                SendSMTPMailMessageObject.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                ' The word "high" maps to MailPriority.High.
                                                                                                                                SendSMTPMailMessageObject.Priority = System.Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                ' This fallback cannot be reached, because the
                                                                                                                                ' importance check earlier admits only the three
                                                                                                                                ' words handled above. It still sets Normal.
                                                                                                                                SendSMTPMailMessageObject.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            End If
                                                                                                                            ' Two CRLF pairs are added before and after the
                                                                                                                            ' body. For example, "Hi" is sent as CRLF CRLF "Hi"
                                                                                                                            ' CRLF CRLF inside the HTML body.
                                                                                                                            SendSMTPMailMessageObject.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf
                                                                                                                            ' These CDO configuration fields are keyed by their
                                                                                                                            ' schema URIs, so the keys must stay exactly as
                                                                                                                            ' written. The value "1" for smtpauthenticate
                                                                                                                            ' selects basic authentication using the username
                                                                                                                            ' and password fields below.
                                                                                                                            SendSMTPMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                                                                                                                            ' The username is handed to CDO as a field value. It
                                                                                                                            ' is only used when Send connects to the server.
                                                                                                                            SendSMTPMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            ' The password is stored as a field alongside the
                                                                                                                            ' username, and neither is echoed into
                                                                                                                            ' GlobalServerResponseString.
                                                                                                                            SendSMTPMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)
                                                                                                                            ' The value "true" turns on SSL for the connection. It
                                                                                                                            ' must be present before Send, because the fields
                                                                                                                            ' are read when the message is sent.
                                                                                                                            SendSMTPMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")
                                                                                                                            ' As with AttachmentsOK, every branch below assigns
                                                                                                                            ' this flag. It decides whether Send is attempted.
                                                                                                                            Dim AttachFilesOK As Boolean = False
                                                                                                                            ' The same Nothing / empty / non-empty rules as the
                                                                                                                            ' first pass apply here, so this pass only ever runs
                                                                                                                            ' on a list that already passed once.
                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                                                    ' These are fresh variables. The first pass's
                                                                                                                                    ' AttachmentCounter and ValidatorFailure belonged to
                                                                                                                                    ' a block that closed before the credential checks,
                                                                                                                                    ' so this flag starts False again.
                                                                                                                                    Dim AttachmentCounter As Integer = 0
                                                                                                                                    ' The flag starts False for this pass and is set
                                                                                                                                    ' True by the first entry that fails.
                                                                                                                                    Dim ValidatorFailure As Boolean = False
                                                                                                                                    ' Attachments are added in list order, so the
                                                                                                                                    ' message carries them in the same order as the
                                                                                                                                    ' caller's list.
                                                                                                                                    For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                                        If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> Nothing Then
                                                                                                                                            If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> "" Then
                                                                                                                                                ' The path check is run again, so it is judged the
                                                                                                                                                ' same way as in the first pass.
                                                                                                                                                If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = True Then
                                                                                                                                                    ' The filename check is run again on the result of
                                                                                                                                                    ' GetEndFilenameFromCompleteFilePath.
                                                                                                                                                    If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter))) = True Then
                                                                                                                                                        ' Every check is repeated while attaching. An entry
                                                                                                                                                        ' that passed the first pass but fails now, for
                                                                                                                                                        ' example a file deleted in between, marks the set
                                                                                                                                                        ' as failed, and the message is not sent.
                                                                                                                                                        If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) = True Then
                                                                                                                                                            ' The file is attached only after it is confirmed to
                                                                                                                                                            ' exist in this pass.
                                                                                                                                                            Try
                                                                                                                                                                ' Any exception from building the attachment is
                                                                                                                                                                ' caught here and counts as a failed entry. It does
                                                                                                                                                                ' not reach the outer Catch.
                                                                                                                                                                SendSMTPMailMessageObject.Attachments.Add(New Web.Mail.MailAttachment(ReceivedAttachmentsArrayList.Item(AttachmentCounter)))
                                                                                                                                                            Catch ExceptionObject As Exception
                                                                                                                                                                ' A constructor failure marks the set as failed, but
                                                                                                                                                                ' the loop still continues with the remaining
                                                                                                                                                                ' entries.
                                                                                                                                                                ValidatorFailure = True
                                                                                                                                                            End Try
                                                                                                                                                        Else
                                                                                                                                                            ' The file was present in the first pass but is gone
                                                                                                                                                            ' now, so the set fails.
                                                                                                                                                            ValidatorFailure = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        ' The filename part failed on the second check.
                                                                                                                                                        ValidatorFailure = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' The full path failed on the second check.
                                                                                                                                                    ValidatorFailure = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' The entry is "".
                                                                                                                                                ValidatorFailure = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' The entry is Nothing.
                                                                                                                                            ValidatorFailure = True
                                                                                                                                        End If
                                                                                                                                    Next
                                                                                                                                    ' If the flag is set, the attachments already added
                                                                                                                                    ' before the failing entry stay on the message
                                                                                                                                    ' object. That message is never sent, and it goes
                                                                                                                                    ' out of scope when the function returns.
                                                                                                                                    If ValidatorFailure = True Then
                                                                                                                                        AttachFilesOK = False
                                                                                                                                    Else
                                                                                                                                        ' Every entry was attached, so the send may go
                                                                                                                                        ' ahead.
                                                                                                                                        AttachFilesOK = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    ' This mirrors the first pass, where a non-null
                                                                                                                                    ' empty list is refused.
                                                                                                                                    AttachFilesOK = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' Nothing means no attachments, so the message is
                                                                                                                                ' sent without any.
                                                                                                                                AttachFilesOK = True
                                                                                                                            End If
                                                                                                                            ' Attachments are all or nothing. If any one entry
                                                                                                                            ' failed, nothing is sent, this returns False, and
                                                                                                                            ' GlobalServerResponseString is not changed.
                                                                                                                            If AttachFilesOK = True Then
                                                                                                                                Try
                                                                                                                                    ' Only ports 26, 443, 465, 587 and 2525 are passed
                                                                                                                                    ' to CDO. Any other value, including 0 when the
                                                                                                                                    ' global was never set, adds no port field, so the
                                                                                                                                    ' library default port is used. For example, 587
                                                                                                                                    ' becomes the field value "587", while 25 or 8025 is
                                                                                                                                    ' silently ignored. ToString.ToLower on an Integer
                                                                                                                                    ' only gives its decimal text.
                                                                                                                                    If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                                                                                                                                        ' The field value is the decimal text of the port,
                                                                                                                                        ' for example "465". It is added after the
                                                                                                                                        ' authentication and SSL fields and before Send
                                                                                                                                        ' reads them all.
                                                                                                                                        SendSMTPMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                                    End If
                                                                                                                                    ' SmtpMail.SmtpServer is a shared, process-wide
                                                                                                                                    ' setting. It is set just before Send so this call
                                                                                                                                    ' uses the server it was given. Any other code that
                                                                                                                                    ' sends mail in the same process sees the same
                                                                                                                                    ' value.
                                                                                                                                    System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                                    ' Send reads the server from SmtpMail.SmtpServer,
                                                                                                                                    ' and it reads the authentication, credential, SSL
                                                                                                                                    ' and optional port settings from the message's
                                                                                                                                    ' Fields.
                                                                                                                                    System.Web.Mail.SmtpMail.Send(SendSMTPMailMessageObject)
                                                                                                                                    ' This is the only line that sets True. It runs only
                                                                                                                                    ' when Send returns without throwing, and nothing
                                                                                                                                    ' after it changes ReturnStatus.
                                                                                                                                    ReturnStatus = True
                                                                                                                                Catch ExceptionObject As Exception
                                                                                                                                    ' On String operands, `<> Nothing` compares as if
                                                                                                                                    ' Nothing were "". A null message and an empty
                                                                                                                                    ' message both take the "no SMTP response" text.
                                                                                                                                    If ExceptionObject.Message.ToString <> Nothing Then
                                                                                                                                        If ExceptionObject.Message.ToString <> "" Then
                                                                                                                                            ' The recorded text reads "Unable to send email.", a
                                                                                                                                            ' blank line, "The SMTP response was...", a blank
                                                                                                                                            ' line, then the exception message and a final CRLF.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ExceptionObject.Message.ToString & vbCrLf
                                                                                                                                        Else
                                                                                                                                            ' An exception whose message is "" produces the same
                                                                                                                                            ' no-response text as the Nothing case below.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        ' The Nothing case records the same no-response text
                                                                                                                                        ' as the empty case above.
                                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                    End If
                                                                                                                                    ' Send failures always return False after recording
                                                                                                                                    ' the text. The message is not retried.
                                                                                                                                    ReturnStatus = False
                                                                                                                                End Try
                                                                                                                            Else
                                                                                                                                ' When the second attachment pass fails, False is
                                                                                                                                ' returned without any response text.
                                                                                                                                ' GlobalServerResponseString still holds whatever an
                                                                                                                                ' earlier call left in it.
                                                                                                                                ReturnStatus = False
                                                                                                                            End If
                                                                                                                        Catch ExceptionObject As Exception
                                                                                                                            ' This catches any exception thrown while building
                                                                                                                            ' the message outside the nested Try blocks. It
                                                                                                                            ' returns False and writes no response text.
                                                                                                                            ReturnStatus = False
                                                                                                                        End Try
                                                                                                                    Else
                                                                                                                        ReturnStatus = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ReturnStatus = False
                                                                                                                End If
                                                                                                            Else
                                                                                                                ReturnStatus = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            ReturnStatus = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        ReturnStatus = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ReturnStatus = False
                                                                                                End If
                                                                                            Else
                                                                                                ReturnStatus = False
                                                                                            End If
                                                                                        Else
                                                                                            ReturnStatus = False
                                                                                        End If
                                                                                    Else
                                                                                        ' This Else is paired with the importance-word test.
                                                                                        ' A value such as "urgent", or a value that is only
                                                                                        ' spaces, lands here.
                                                                                        ReturnStatus = False
                                                                                    End If
                                                                                Else
                                                                                    ReturnStatus = False
                                                                                End If
                                                                            Else
                                                                                ReturnStatus = False
                                                                            End If
                                                                        Else
                                                                            ReturnStatus = False
                                                                        End If
                                                                    Else
                                                                        ReturnStatus = False
                                                                    End If
                                                                Else
                                                                    ReturnStatus = False
                                                                End If
                                                            Else
                                                                ReturnStatus = False
                                                            End If
                                                        Else
                                                            ReturnStatus = False
                                                        End If
                                                    Else
                                                        ReturnStatus = False
                                                    End If
                                                Else
                                                    ReturnStatus = False
                                                End If
                                            Else
                                                ReturnStatus = False
                                            End If
                                        Else
                                            ReturnStatus = False
                                        End If
                                    Else
                                        ReturnStatus = False
                                    End If
                                Else
                                    ReturnStatus = False
                                End If
                            Else
                                ReturnStatus = False
                            End If
                        Else
                            ReturnStatus = False
                        End If
                    Else
                        ReturnStatus = False
                    End If
                Else
                    ReturnStatus = False
                End If
            Else
                ReturnStatus = False
            End If
        Else
            ' This Else is paired with the very first test, on the recipient address being Nothing
            ' or "".
            ReturnStatus = False
        End If
        ' This is the single exit point. Every path above sets ReturnStatus, and it is True only
        ' after a completed Send.
        Return ReturnStatus
    End Function
End Module
