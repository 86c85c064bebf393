Option Explicit On

Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Web.Mail

Partial Module CommandLineSMTP

    'SMTP Functions

    'Send SSL Authenticated plain text email subroutine...
    Private Function CLSMTPSendSSLAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        ' Returns True only when SmtpMail.Send completes without an exception; every failed check
        ' and every caught exception returns False. Inputs are checked in a fixed order
        ' (recipient, sender, reply-to, subject, body, importance, server, attachments, username,
        ' password), and the first failure ends the checks.
        Dim BooleanReturnedMessageSent As Boolean = False

        ' In Visual Basic, comparing a String with <> Nothing treats Nothing as an empty string,
        ' so both Nothing and "" fail this test. Every <> Nothing check below works the same way,
        ' while IsNot Nothing rejects only a null reference and lets "" through.
        If ReceivedToEmailAddress <> Nothing Then
            If ReceivedToEmailAddress <> "" Then
                If GlobalLibraryDLL.IsEmailAddressValid(ReceivedToEmailAddress) = True Then

                    ' IsNot Nothing rejects only a null reference. An empty display name passes,
                    ' and the address is then used without a name.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' Or does not short-circuit, so the name validator also runs on an empty
                        ' string. The name is accepted when it is either valid or empty.
                        If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then

                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedFromEmailAddress) = True Then

                                        ' A sender display name of Nothing fails the whole call,
                                        ' even though an empty name is accepted; a caller that
                                        ' wants no sender name must pass an empty string. This
                                        ' matches the recipient display name rule, so both name
                                        ' parameters treat Nothing and "" differently.
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            ' When this passes with an empty name, the From value
                                            ' built later is the bare sender address. A non-empty
                                            ' name is inserted into the header text exactly as the
                                            ' validator accepted it.
                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then

                                                ' The reply-to pair may be empty, but neither string
                                                ' may be Nothing. A caller with no reply-to passes
                                                ' "" for both the address and the name; passing
                                                ' Nothing for either returns False.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    ' An empty reply-to address is allowed and means no
                                                    ' Reply-To header is added. Nothing is still
                                                    ' rejected by the line above.
                                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then

                                                        ' The reply-to display name is checked even when the
                                                        ' reply-to address is empty. A non-empty name that
                                                        ' fails the validator ends the call, although
                                                        ' without an address that name would never be used
                                                        ' in the message.
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then

                                                                ' The subject may be empty but must not be Nothing.
                                                                ' No other check is made on its content.
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    ' The body must not be Nothing or empty. It is not
                                                                    ' trimmed, so a body of only spaces passes.
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        If ReceivedMessageBodyString <> "" Then

                                                                            ' Importance has no default: Nothing or an empty
                                                                            ' string returns False instead of falling back to
                                                                            ' normal. Callers must always pass one of the three
                                                                            ' accepted words.
                                                                            If ReceivedImportance <> Nothing Then
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Trim and ToLower are safe here because Nothing and
                                                                                    ' "" were rejected above. " Low " and "HIGH" both
                                                                                    ' pass the check.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then

                                                                                        ' The server address only has to be non-empty. Its
                                                                                        ' format is not checked here.
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            ' Apart from being non-empty, the server string is
                                                                                            ' passed unchanged to SmtpMail.SmtpServer. A bad
                                                                                            ' host name is only discovered when Send fails, and
                                                                                            ' that failure lands in the inner Catch, which
                                                                                            ' records the message text.
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                ' Starts False, so only the explicit branches below
                                                                                                ' can make it True. Its value decides whether the
                                                                                                ' username and password are examined at all.
                                                                                                Dim AttachmentsPassedVerificationChecks As Boolean = False

                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    ' A list that is present but empty is rejected, and
                                                                                                    ' nothing is sent. To send without attachments, pass
                                                                                                    ' Nothing, which skips every attachment check.
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                        ' By this point Count is at least 1, so the loop
                                                                                                        ' body runs at least once. Indexes go from 0 to
                                                                                                        ' Count - 1. For a list of three paths the loop
                                                                                                        ' visits 0, 1 and 2 and checks every one of them.
                                                                                                        Dim CounterInteger As Integer = 0
                                                                                                        ' Works as a latch: once any entry sets it True,
                                                                                                        ' later valid entries cannot clear it. For example,
                                                                                                        ' with three paths where only the one at index 1 is
                                                                                                        ' missing on disk, the flag becomes True at index 1
                                                                                                        ' and stays True through index 2, so verification
                                                                                                        ' fails.
                                                                                                        Dim InvalidAttachmentsFound As Boolean = False

                                                                                                        ' The loop does not stop at the first bad entry. A
                                                                                                        ' single bad entry anywhere in the list fails the
                                                                                                        ' whole send.
                                                                                                        For CounterInteger = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            ' An entry that is Nothing or an empty string counts
                                                                                                            ' as invalid, the same way the string checks above
                                                                                                            ' treat those values.
                                                                                                            If ReceivedAttachmentsArrayList.Item(CounterInteger) <> Nothing Then
                                                                                                                If ReceivedAttachmentsArrayList.Item(CounterInteger) <> "" Then

                                                                                                                    ' Each entry must pass three checks in order: the
                                                                                                                    ' path must be valid, the file name at the end of
                                                                                                                    ' the path must be valid, and the file must exist.
                                                                                                                    If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then
                                                                                                                        ' The name taken from the end of the path is
                                                                                                                        ' validated separately from the full path. A path
                                                                                                                        ' that passes IsFilePathValid can therefore still be
                                                                                                                        ' rejected because of its last segment.
                                                                                                                        If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger))) = True Then
                                                                                                                            ' The existence check runs only for entries whose
                                                                                                                            ' path and end name already passed. A passing entry
                                                                                                                            ' takes the empty Then branch, which leaves
                                                                                                                            ' InvalidAttachmentsFound unchanged.
                                                                                                                            If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then

                                                                                                                            Else
                                                                                                                                ' The path and name were valid, but
                                                                                                                                ' DoesFileExistAtFullServerFilePath returned False
                                                                                                                                ' for this entry.
                                                                                                                                InvalidAttachmentsFound = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' The end file name failed IsFilenameValid, so the
                                                                                                                            ' existence check is never made for this entry.
                                                                                                                            InvalidAttachmentsFound = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' The full path failed IsFilePathValid, so neither
                                                                                                                        ' the name nor the existence check runs for this
                                                                                                                        ' entry.
                                                                                                                        InvalidAttachmentsFound = True
                                                                                                                    End If

                                                                                                                Else
                                                                                                                    InvalidAttachmentsFound = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' The entry failed the Nothing-or-empty test, so no
                                                                                                                ' path, name or existence check is made on it.
                                                                                                                InvalidAttachmentsFound = True
                                                                                                            End If
                                                                                                        Next CounterInteger

                                                                                                        ' The latch becomes the verification result: the
                                                                                                        ' list passes only when no entry set
                                                                                                        ' InvalidAttachmentsFound during the loop.
                                                                                                        If InvalidAttachmentsFound = True Then
                                                                                                            AttachmentsPassedVerificationChecks = False
                                                                                                        Else
                                                                                                            AttachmentsPassedVerificationChecks = True
                                                                                                        End If

                                                                                                    Else
                                                                                                        ' Reached for a list whose Count is zero. The
                                                                                                        ' username and password are then never examined, and
                                                                                                        ' the call returns False through the Else that
                                                                                                        ' follows the credential block.
                                                                                                        AttachmentsPassedVerificationChecks = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' Passing Nothing for the list means there are no
                                                                                                    ' attachments, and that counts as passing.
                                                                                                    AttachmentsPassedVerificationChecks = True
                                                                                                End If


                                                                                                ' Attachments are checked before the credentials, so
                                                                                                ' a bad attachment fails the call whatever the
                                                                                                ' username and password are.
                                                                                                If AttachmentsPassedVerificationChecks = True Then

                                                                                                    ' Credentials are required on every call. The
                                                                                                    ' message always asks for authentication with these
                                                                                                    ' values, so no path sends without a username and
                                                                                                    ' password.
                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        If ReceivedUsername <> "" Then

                                                                                                            ' The username is rejected if it contains a space,
                                                                                                            ' tab, CR or LF anywhere. No other characters are
                                                                                                            ' checked.
                                                                                                            If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then

                                                                                                                ' The password only has to be non-empty. Spaces and
                                                                                                                ' any other characters are accepted as they are.
                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    ' An empty password ends the call here, before any
                                                                                                                    ' message object is created or any header is built.
                                                                                                                    If ReceivedPassword <> "" Then

                                                                                                                        ' Any exception thrown while the message is built or
                                                                                                                        ' the attachments are added, outside the inner send
                                                                                                                        ' Try, returns False and records no server response.
                                                                                                                        Try

                                                                                                                            ' Fully qualified because both imported namespaces
                                                                                                                            ' define a MailMessage type, so the short name would
                                                                                                                            ' be ambiguous. The same applies to MailPriority
                                                                                                                            ' below.
                                                                                                                            Dim MailMessage As New System.Web.Mail.MailMessage 'Create a new mail message...

                                                                                                                            'Use the recipient display name if it was provided...
                                                                                                                            If ReceivedToDisplayName <> "" Then
                                                                                                                                ' The display name and address are joined as "Name
                                                                                                                                ' <address>". The display name is inserted exactly
                                                                                                                                ' as passed, after the validator accepted it.
                                                                                                                                MailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                ' With no display name, To holds only the address.
                                                                                                                                ' The Nothing case cannot reach this point, because
                                                                                                                                ' IsNot Nothing was checked earlier.
                                                                                                                                MailMessage.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            'Use the sender display name if it was provided...
                                                                                                                            If ReceivedFromDisplayName <> "" Then
                                                                                                                                MailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                MailMessage.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            'Use the reply to display name if it was provided...
                                                                                                                            If ReceivedReplyToEmailAddress <> "" Then
                                                                                                                                ' Reached only for a non-empty reply-to address. Any
                                                                                                                                ' reply-to display name given without an address is
                                                                                                                                ' dropped without an error.
                                                                                                                                If ReceivedReplyToDisplayName <> "" Then
                                                                                                                                    ' Added as a raw header, in the same "Name
                                                                                                                                    ' <address>" form used for To and From.
                                                                                                                                    MailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    MailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                            ' This header is added to every message, whatever
                                                                                                                            ' the inputs are.
                                                                                                                            MailMessage.Headers.Add("X-Mailer", "Command Line SMTP - www.mailsender.example")

                                                                                                                            ' An empty subject leaves Subject unset. Nothing was
                                                                                                                            ' already rejected above.
                                                                                                                            If ReceivedMessageSubject <> "" Then
                                                                                                                                MailMessage.Subject = ReceivedMessageSubject
                                                                                                                            End If

                                                                                                                            'Send as plain text...
                                                                                                                            MailMessage.BodyFormat = Web.Mail.MailFormat.Text

                                                                                                                            ' Importance was already limited to low, normal or
                                                                                                                            ' high, ignoring case and surrounding spaces. For
                                                                                                                            ' example, " HIGH " maps to High here.
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                ' These tests repeat the normalisation used in
                                                                                                                                ' validation. Exactly one of the three named
                                                                                                                                ' branches matches any importance string that got
                                                                                                                                ' this far, so the mapping cannot disagree with the
                                                                                                                                ' earlier check.
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            End If

                                                                                                                            ' The body text is wrapped in two CRLF pairs before
                                                                                                                            ' and after, which adds 8 characters. A body of "Hi"
                                                                                                                            ' (2 characters) goes out as 10, with two empty
                                                                                                                            ' lines ahead of the text.
                                                                                                                            MailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                                            'This is for authentication...
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                                                                                                                            ' CDO reads these fields per message. The
                                                                                                                            ' smtpauthenticate value of "1" on the line above
                                                                                                                            ' selects basic authentication, which uses this
                                                                                                                            ' username and the password on the next line.
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            ' The password goes into the message fields exactly
                                                                                                                            ' as given, after only the non-empty check. It is
                                                                                                                            ' not trimmed, so leading or trailing spaces are
                                                                                                                            ' sent as part of it.
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)
                                                                                                                            ' The value "true" tells CDO to use an SSL connection
                                                                                                                            ' to the server for this message.
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")

                                                                                                                            ' A second pass over the attachments adds each file
                                                                                                                            ' to the message. The outcome of this pass decides
                                                                                                                            ' whether Send is called at all.
                                                                                                                            Dim AttachmentsAddedInSuccessfully As Boolean = False

                                                                                                                            'Add attachment to message...
                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                                                    Dim CounterInteger As Integer = 0
                                                                                                                                    ' Works as a latch, like InvalidAttachmentsFound in
                                                                                                                                    ' the first pass. It also records failures while
                                                                                                                                    ' creating or adding a MailAttachment, which the
                                                                                                                                    ' first pass cannot detect because it never builds
                                                                                                                                    ' one.
                                                                                                                                    Dim ProblemFound As Boolean = False

                                                                                                                                    ' Every attachment is checked again right before it
                                                                                                                                    ' is added. A file that disappeared after the first
                                                                                                                                    ' pass therefore still stops the send.
                                                                                                                                    For CounterInteger = 0 To ReceivedAttachmentsArrayList.Count - 1

                                                                                                                                        ' The same five checks, in the same order, as the
                                                                                                                                        ' first pass. An entry that fails any of them is not
                                                                                                                                        ' added and sets ProblemFound. The loop then carries
                                                                                                                                        ' on with the next entry.
                                                                                                                                        If ReceivedAttachmentsArrayList.Item(CounterInteger) <> Nothing Then
                                                                                                                                            If ReceivedAttachmentsArrayList.Item(CounterInteger) <> "" Then
                                                                                                                                                If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then
                                                                                                                                                    If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger))) = True Then
                                                                                                                                                        If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then

                                                                                                                                                            'Add attachment...
                                                                                                                                                            Try
                                                                                                                                                                ' Any exception from MailAttachment or
                                                                                                                                                                ' Attachments.Add marks a problem, and the loop goes
                                                                                                                                                                ' on with the remaining entries instead of aborting.
                                                                                                                                                                MailMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList.Item(CounterInteger)))
                                                                                                                                                            Catch ErrorException As Exception
                                                                                                                                                                ' The exception is discarded here: its message is
                                                                                                                                                                ' not copied into GlobalServerResponseString, so a
                                                                                                                                                                ' failed attachment leaves no recorded reason.
                                                                                                                                                                ProblemFound = True
                                                                                                                                                            End Try

                                                                                                                                                        Else
                                                                                                                                                            ' The file no longer exists at this point, for
                                                                                                                                                            ' example because it was removed after the first
                                                                                                                                                            ' pass.
                                                                                                                                                            ProblemFound = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        ' The end file name failed IsFilenameValid on this
                                                                                                                                                        ' second pass.
                                                                                                                                                        ProblemFound = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' The full path failed IsFilePathValid on this
                                                                                                                                                    ' second pass.
                                                                                                                                                    ProblemFound = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ProblemFound = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' The entry failed the Nothing-or-empty test on this
                                                                                                                                            ' second pass.
                                                                                                                                            ProblemFound = True
                                                                                                                                        End If
                                                                                                                                    Next CounterInteger

                                                                                                                                    ' One failed entry is enough to block the send, even
                                                                                                                                    ' if the other attachments were added.
                                                                                                                                    If ProblemFound = True Then
                                                                                                                                        ' Attachments already added stay on the message
                                                                                                                                        ' object, but Send is never called, so they go
                                                                                                                                        ' nowhere.
                                                                                                                                        AttachmentsAddedInSuccessfully = False
                                                                                                                                    Else
                                                                                                                                        ' Every entry passed all checks and was added
                                                                                                                                        ' without an exception.
                                                                                                                                        AttachmentsAddedInSuccessfully = True
                                                                                                                                    End If

                                                                                                                                Else
                                                                                                                                    AttachmentsAddedInSuccessfully = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' A Nothing list means that no attachments were
                                                                                                                                ' added and nothing blocks the send.
                                                                                                                                AttachmentsAddedInSuccessfully = True
                                                                                                                            End If

                                                                                                                            ' If any attachment could not be added, the message
                                                                                                                            ' is not sent and no server response is recorded.
                                                                                                                            If AttachmentsAddedInSuccessfully = True Then

                                                                                                                                ' An exception from the port field, the server
                                                                                                                                ' assignment or Send is caught by this Try's own
                                                                                                                                ' Catch rather than the outer one. These steps are
                                                                                                                                ' therefore the only ones whose failure is recorded
                                                                                                                                ' as a response.
                                                                                                                                Try
                                                                                                                                    'Specify the port if it is one of the listed port numbers...
                                                                                                                                    If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                                                                                                                                        ' The port is stored as its text form. For example,
                                                                                                                                        ' 587 adds the field with the value "587", while any
                                                                                                                                        ' value outside the five listed ones, such as 25,
                                                                                                                                        ' adds no port field to the message at all.
                                                                                                                                        MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                                    End If

                                                                                                                                    'Send email via SMTP...
                                                                                                                                    SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                                    ' SmtpServer, set on the line above, is a Shared
                                                                                                                                    ' property of SmtpMail. It must be set before Send,
                                                                                                                                    ' and its value stays in place for any later
                                                                                                                                    ' SmtpMail send in the same process.
                                                                                                                                    SmtpMail.Send(MailMessage)
                                                                                                                                    ' This is the only place where the result becomes
                                                                                                                                    ' True.
                                                                                                                                    BooleanReturnedMessageSent = True
                                                                                                                                Catch ErrorException As Exception
                                                                                                                                    ' Only this catch writes GlobalServerResponseString.
                                                                                                                                    ' Validation failures, attachment failures and
                                                                                                                                    ' exceptions caught by the outer Try all return
                                                                                                                                    ' False without touching it, so it keeps whatever an
                                                                                                                                    ' earlier call left there. Only the top-level
                                                                                                                                    ' exception's Message is recorded; inner exceptions
                                                                                                                                    ' are not read.
                                                                                                                                    If ErrorException.Message.ToString <> Nothing Then
                                                                                                                                        If ErrorException.Message.ToString <> "" Then
                                                                                                                                            ' For an exception message of X, the stored text is
                                                                                                                                            ' the line "Unable to send email.", a blank line,
                                                                                                                                            ' "The SMTP response was...", another blank line,
                                                                                                                                            ' then X followed by a line break.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ErrorException.Message.ToString & vbCrLf
                                                                                                                                        Else
                                                                                                                                            ' An empty exception message is still recorded as a
                                                                                                                                            ' failure, with a fixed no-response text in place of
                                                                                                                                            ' the server's words.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                    End If
                                                                                                                                    ' Send threw, so the line that sets True never ran;
                                                                                                                                    ' the result stays False, as it was initialised.
                                                                                                                                    BooleanReturnedMessageSent = False
                                                                                                                                End Try

                                                                                                                            Else
                                                                                                                                ' The second attachment pass found a problem.
                                                                                                                                ' SmtpMail.SmtpServer is not assigned on this path,
                                                                                                                                ' so it keeps whatever value an earlier call left
                                                                                                                                ' there.
                                                                                                                                BooleanReturnedMessageSent = False
                                                                                                                            End If
                                                                                                                        Catch ErrorException As Exception
                                                                                                                            ' Catches exceptions thrown while the message is
                                                                                                                            ' built, such as from adding headers or fields, and
                                                                                                                            ' any exception that escapes the inner Catch. The
                                                                                                                            ' result is False, and no response text is written.
                                                                                                                            BooleanReturnedMessageSent = False
                                                                                                                        End Try

                                                                                                                    Else
                                                                                                                        BooleanReturnedMessageSent = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' The password is Nothing or empty.
                                                                                                                    BooleanReturnedMessageSent = False
                                                                                                                End If

                                                                                                            Else
                                                                                                                ' The username contains a space, tab, CR or LF.
                                                                                                                BooleanReturnedMessageSent = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            BooleanReturnedMessageSent = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' The username is Nothing or empty.
                                                                                                        BooleanReturnedMessageSent = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' Attachment verification failed, including for a
                                                                                                    ' list that is present but empty. The credentials
                                                                                                    ' are never examined on this path.
                                                                                                    BooleanReturnedMessageSent = False
                                                                                                End If
                                                                                            Else
                                                                                                BooleanReturnedMessageSent = False
                                                                                            End If
                                                                                        Else
                                                                                            ' The server address is Nothing or empty.
                                                                                            BooleanReturnedMessageSent = False
                                                                                        End If
                                                                                    Else
                                                                                        ' After trimming and lowering, the importance text
                                                                                        ' is not low, normal or high. For example, "urgent"
                                                                                        ' or "med" ends the call here.
                                                                                        BooleanReturnedMessageSent = False
                                                                                    End If
                                                                                Else
                                                                                    BooleanReturnedMessageSent = False
                                                                                End If
                                                                            Else
                                                                                ' The importance is Nothing or empty.
                                                                                BooleanReturnedMessageSent = False
                                                                            End If
                                                                        Else
                                                                            BooleanReturnedMessageSent = False
                                                                        End If
                                                                    Else
                                                                        ' The body is Nothing or empty.
                                                                        BooleanReturnedMessageSent = False
                                                                    End If
                                                                Else
                                                                    ' The subject is Nothing; an empty subject would
                                                                    ' have passed.
                                                                    BooleanReturnedMessageSent = False
                                                                End If
                                                            Else
                                                                ' A non-empty reply-to display name was rejected by
                                                                ' IsForenameSurnameValid.
                                                                BooleanReturnedMessageSent = False
                                                            End If
                                                        Else
                                                            ' The reply-to display name is Nothing; an empty
                                                            ' string would have passed.
                                                            BooleanReturnedMessageSent = False
                                                        End If
                                                    Else
                                                        ' A non-empty reply-to address was rejected by
                                                        ' IsEmailAddressValid.
                                                        BooleanReturnedMessageSent = False
                                                    End If
                                                Else
                                                    ' The reply-to address is Nothing; an empty string
                                                    ' would have passed.
                                                    BooleanReturnedMessageSent = False
                                                End If
                                            Else
                                                ' A non-empty sender display name was rejected by
                                                ' IsForenameSurnameValid.
                                                BooleanReturnedMessageSent = False
                                            End If
                                        Else
                                            ' The sender display name is Nothing.
                                            BooleanReturnedMessageSent = False
                                        End If
                                    Else
                                        ' The sender address was rejected by IsEmailAddressValid.
                                        BooleanReturnedMessageSent = False
                                    End If
                                Else
                                    BooleanReturnedMessageSent = False
                                End If
                            Else
                                ' The sender address is Nothing or empty.
                                BooleanReturnedMessageSent = False
                            End If
                        Else
                            ' A non-empty recipient display name was rejected by
                            ' IsForenameSurnameValid.
                            BooleanReturnedMessageSent = False
                        End If
                    Else
                        ' The recipient display name is Nothing.
                        BooleanReturnedMessageSent = False
                    End If
                Else
                    ' The recipient address was rejected by IsEmailAddressValid.
                    BooleanReturnedMessageSent = False
                End If
            Else
                BooleanReturnedMessageSent = False
            End If
        Else
            ' The recipient address is Nothing or empty. This is the first check in the sequence,
            ' so no other parameter is examined.
            BooleanReturnedMessageSent = False
        End If

        ' This is the single exit, so every path returns the value set in its own branch.
        Return BooleanReturnedMessageSent

    End Function

End Module
