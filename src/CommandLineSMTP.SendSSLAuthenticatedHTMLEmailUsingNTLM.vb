Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.IO
Imports System.Net.Sockets
Imports System.DirectoryServices

Partial Module CommandLineSMTP

    'Send a SSL authenticated HTML email using the .NET framework
    Private Function CLSMTPSendSSLAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        'Initialise variables
        Dim EmailSentBoolean As Boolean = False

        'Validate the input variables
        If (ReceivedToEmailAddress <> Nothing) Then
            ' For a String, VB's <> treats Nothing as an empty string, so the test above and this
            ' one both reject both null and "". Every failed check in this chain returns False
            ' with no message. GlobalServerResponseString is written only when Send itself throws,
            ' so after a validation failure it still holds whatever an earlier call left in it.
            If (ReceivedToEmailAddress <> "") Then
                ' The address reaches IsEmailAddressValid only after it is known to be a non-empty
                ' string, and the test needs a result of exactly True. Validation runs in a fixed
                ' order: To, then From, then reply-to, then subject, body, importance, server,
                ' attachments, username and password. The first bad argument decides the outcome,
                ' and later ones are never inspected. For example, a valid To address with an
                ' invalid From address never gets as far as the subject or the server.
                If (GlobalLibraryDLL.IsEmailAddressValid(ReceivedToEmailAddress) = True) Then
                    ' Display names are tested with IsNot, so a null name fails. An empty name is
                    ' accepted and means no display name.
                    If (ReceivedToDisplayName IsNot Nothing) Then
                        ' Or does not short-circuit, so IsForenameSurnameValid still runs on an
                        ' empty name. When the name is empty, its result does not affect the
                        ' outcome.
                        If (GlobalLibraryDLL.IsForenameSurnameValid(ReceivedToDisplayName) = True) Or (ReceivedToDisplayName = "") Then
                            ' From here the sender's address and name are checked the same way as
                            ' the recipient's. The address must be non-empty and accepted by
                            ' IsEmailAddressValid. The display name must be non-null and either
                            ' empty or accepted by IsForenameSurnameValid.
                            If (ReceivedFromEmailAddress <> Nothing) Then
                                ' As with the To address, this test follows the Nothing
                                ' comparison. Both must pass before IsEmailAddressValid is called
                                ' on the From address.
                                If (ReceivedFromEmailAddress <> "") Then
                                    ' Only a From address that IsEmailAddressValid accepts goes
                                    ' on. The same string is later placed unchanged in the From
                                    ' header, with or without a display name.
                                    If (GlobalLibraryDLL.IsEmailAddressValid(ReceivedFromEmailAddress) = True) Then
                                        ' A From display name of Nothing stops validation here. An
                                        ' empty one passes and later makes the From header a bare
                                        ' address.
                                        If (ReceivedFromDisplayName IsNot Nothing) Then
                                            ' The empty-name alternative works as it does for the
                                            ' To name, and an empty From name passes whatever
                                            ' IsForenameSurnameValid returns. A name that passes
                                            ' becomes the text placed before the angle brackets in
                                            ' the From header.
                                            If (GlobalLibraryDLL.IsForenameSurnameValid(ReceivedFromDisplayName) = True) Or (ReceivedFromDisplayName = "") Then
                                                ' The reply-to address may be empty, which means no
                                                ' Reply-To header is added. A null reply-to address
                                                ' fails.
                                                If (ReceivedReplyToEmailAddress IsNot Nothing) Then
                                                    ' Because Or evaluates both sides,
                                                    ' IsEmailAddressValid is also called for an empty
                                                    ' reply-to address. An empty address passes through
                                                    ' the second condition whatever that call returns,
                                                    ' while a non-empty one must be accepted by the
                                                    ' validator.
                                                    If (GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) = True) Or (ReceivedReplyToEmailAddress = "") Then
                                                        ' A reply-to display name must be non-null even when
                                                        ' no reply-to address is given. In that case it is
                                                        ' checked but never used.
                                                        If (ReceivedReplyToDisplayName IsNot Nothing) Then
                                                            ' The reply-to display name is checked by
                                                            ' IsForenameSurnameValid under the same rule as the
                                                            ' To and From names. It only reaches the message
                                                            ' when a reply-to address is also present.
                                                            If (GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) = True) Or (ReceivedReplyToDisplayName = "") Then
                                                                ' A null subject fails. An empty subject is
                                                                ' accepted, and the Subject property is then left
                                                                ' unset.
                                                                If (ReceivedMessageSubject IsNot Nothing) Then
                                                                    ' The body must be non-empty, unlike the subject. It
                                                                    ' is later wrapped with two CRLF pairs on each side,
                                                                    ' so "Hi" is sent as CRLF CRLF "Hi" CRLF CRLF.
                                                                    If (ReceivedMessageBodyString <> Nothing) Then
                                                                        ' This pairs with the preceding Nothing test on the
                                                                        ' body. Only a body that passes both goes on to the
                                                                        ' importance checks.
                                                                        If (ReceivedMessageBodyString <> "") Then
                                                                            ' The null test on importance must stay ahead of the
                                                                            ' Trim and ToLower calls below. Those are instance
                                                                            ' calls, and on Nothing they would throw a
                                                                            ' NullReferenceException. No Try surrounds the
                                                                            ' validation chain, so that exception would leave
                                                                            ' the function instead of producing False.
                                                                            If (ReceivedImportance <> Nothing) Then
                                                                                ' Importance passes only after both of these tests,
                                                                                ' so the set check below always works on a real
                                                                                ' string.
                                                                                If (ReceivedImportance <> "") Then
                                                                                    ' Importance is trimmed and lower-cased before
                                                                                    ' matching, so " High " is accepted. The same
                                                                                    ' normalisation is applied again when the priority
                                                                                    ' is set.
                                                                                    If (ReceivedImportance.Trim.ToLower = "low") Or (ReceivedImportance.Trim.ToLower = "normal") Or (ReceivedImportance.Trim.ToLower = "high") Then
                                                                                        ' The server address is only checked for presence,
                                                                                        ' and no format test is applied. Whatever string
                                                                                        ' passes here is assigned to SmtpMail.SmtpServer
                                                                                        ' just before Send, so any problem with it can only
                                                                                        ' show up when Send runs. Its exception text is then
                                                                                        ' kept in GlobalServerResponseString.
                                                                                        If (ReceivedSMTPServerAddress <> Nothing) Then
                                                                                            ' Once both server tests pass, the function moves to
                                                                                            ' the attachments. These are checked before the
                                                                                            ' username and password, so a bad attachment list
                                                                                            ' stops the call before the credentials are
                                                                                            ' examined.
                                                                                            If (ReceivedSMTPServerAddress <> "") Then
                                                                                                'Initialise variables
                                                                                                Dim AttachmentsSafeBoolean As Boolean = False

                                                                                                'Validate the attachments
                                                                                                If (ReceivedAttachmentsArrayList IsNot Nothing) Then
                                                                                                    ' A list with no entries fails the whole send (see
                                                                                                    ' the Else below). To send without attachments, pass
                                                                                                    ' Nothing instead of an empty list.
                                                                                                    If (ReceivedAttachmentsArrayList.Count > 0) Then
                                                                                                        'Initialise variables
                                                                                                        Dim Counter1Integer As Integer = 0
                                                                                                        ' Every entry is checked without stopping at the
                                                                                                        ' first bad one. A single null, blank, invalid or
                                                                                                        ' missing path makes the whole list fail.
                                                                                                        Dim AttachmentsNotSafeBoolean = False
                                                                                                        'Check the attachment path is not NULL, blank, or does not contain a quantity of invalid characters
                                                                                                        For Counter1Integer = 0 To ReceivedAttachmentsArrayList.Count - 1 Step 1
                                                                                                            'Check the path is valid
                                                                                                            If (ReceivedAttachmentsArrayList.Item(Counter1Integer) <> Nothing) Then
                                                                                                                ' ArrayList items are typed as Object, so these
                                                                                                                ' comparisons with Nothing and "" are late-bound.
                                                                                                                ' For a string entry they behave as in the address
                                                                                                                ' checks above, where Nothing and "" are treated
                                                                                                                ' alike. The same entry is passed to each
                                                                                                                ' GlobalLibraryDLL check below.
                                                                                                                If (ReceivedAttachmentsArrayList.Item(Counter1Integer) <> "") Then
                                                                                                                    ' The full path is checked first, then only its last
                                                                                                                    ' part as a filename, then that the file exists. An
                                                                                                                    ' entry must pass all three.
                                                                                                                    If (GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(Counter1Integer)) = True) Then
                                                                                                                        'Check the filename is valid
                                                                                                                        If (GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(Counter1Integer))) = True) Then
                                                                                                                            'Check the file exists
                                                                                                                            If (GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(Counter1Integer)) = False) Then
                                                                                                                                ' The path and filename were both accepted, but no
                                                                                                                                ' file was found at the path, so the entry is marked
                                                                                                                                ' as not safe. Inside the loop the flag is only ever
                                                                                                                                ' set to True. Once one entry fails, later good
                                                                                                                                ' entries cannot clear it.
                                                                                                                                AttachmentsNotSafeBoolean = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' IsFilenameValid did not accept the last part of
                                                                                                                            ' the path, as returned by
                                                                                                                            ' GetEndFilenameFromCompleteFilePath. The existence
                                                                                                                            ' check is therefore skipped for this entry, and the
                                                                                                                            ' entry is marked as not safe.
                                                                                                                            AttachmentsNotSafeBoolean = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' IsFilePathValid rejected the whole path, so
                                                                                                                        ' neither the filename check nor the existence check
                                                                                                                        ' runs for this entry.
                                                                                                                        AttachmentsNotSafeBoolean = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' This pairs with the empty-string test on this
                                                                                                                    ' entry. The entry is marked as not safe, and the
                                                                                                                    ' loop moves on to the next index.
                                                                                                                    AttachmentsNotSafeBoolean = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' An entry equal to Nothing is marked as not safe
                                                                                                                ' without any library check being called. An empty
                                                                                                                ' string compares the same way.
                                                                                                                AttachmentsNotSafeBoolean = True
                                                                                                            End If
                                                                                                        Next
                                                                                                        'Provide a success flag if the attachment paths are safe
                                                                                                        If (AttachmentsNotSafeBoolean = True) Then
                                                                                                            ' At least one entry failed, so the whole list is
                                                                                                            ' rejected. For example, a list of three paths whose
                                                                                                            ' second file does not exist still gets here after
                                                                                                            ' all three have been checked. The function then
                                                                                                            ' returns False without examining the username or
                                                                                                            ' password and without creating a message.
                                                                                                            AttachmentsSafeBoolean = False
                                                                                                        Else
                                                                                                            ' Every entry passed all three checks, so validation
                                                                                                            ' continues with the username, and each entry will
                                                                                                            ' be checked again when it is attached.
                                                                                                            AttachmentsSafeBoolean = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' This is the only branch where a list that exists
                                                                                                        ' is rejected without any entry being inspected,
                                                                                                        ' because its Count is zero.
                                                                                                        AttachmentsSafeBoolean = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' No list at all counts as safe, and the message is
                                                                                                    ' sent without attachments.
                                                                                                    AttachmentsSafeBoolean = True
                                                                                                End If

                                                                                                'Check the attachment paths are valid
                                                                                                If (AttachmentsSafeBoolean = True) Then
                                                                                                    ' The username is checked only after the attachments
                                                                                                    ' pass. It must be non-empty and contain no space,
                                                                                                    ' tab, CR or LF.
                                                                                                    If (ReceivedUsername <> Nothing) Then
                                                                                                        ' Both tests on the username must pass before the
                                                                                                        ' IndexOf calls below, which would throw on Nothing.
                                                                                                        ' That exception would not be caught, because the
                                                                                                        ' Try begins only after the password checks.
                                                                                                        If (ReceivedUsername <> "") Then
                                                                                                            ' For example, "mail user" and a name ending in a
                                                                                                            ' line break both fail here.
                                                                                                            If (ReceivedUsername.IndexOf(" ") = -1) And (ReceivedUsername.IndexOf(vbTab) = -1) And (ReceivedUsername.IndexOf(vbCrLf) = -1) And (ReceivedUsername.IndexOf(vbCr) = -1) And (ReceivedUsername.IndexOf(vbLf) = -1) Then
                                                                                                                ' The password is checked for presence only after
                                                                                                                ' the username has passed its character rules. It
                                                                                                                ' goes into the message fields exactly as given,
                                                                                                                ' including any leading or trailing spaces.
                                                                                                                If (ReceivedPassword <> Nothing) Then
                                                                                                                    ' The password only has to be non-empty; no
                                                                                                                    ' character rules are applied to it.
                                                                                                                    If (ReceivedPassword <> "") Then
                                                                                                                        ' Any exception while the message is being built
                                                                                                                        ' falls to the outer Catch. That returns False
                                                                                                                        ' without setting GlobalServerResponseString.
                                                                                                                        Try
                                                                                                                            'Initialise variables
                                                                                                                            Dim MailMessage As New System.Web.Mail.MailMessage

                                                                                                                            'Specify the to email address
                                                                                                                            If (ReceivedToDisplayName <> "") Then
                                                                                                                                ' With a display name, the To header takes the form
                                                                                                                                ' Name <address>. For example, the display name
                                                                                                                                ' "Support" with address A produces "Support <A>".
                                                                                                                                ' The name is inserted as given, without quotation
                                                                                                                                ' marks.
                                                                                                                                MailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                ' Without a display name, the bare address is used.
                                                                                                                                MailMessage.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            'Specify the from email address
                                                                                                                            If (ReceivedFromDisplayName <> "") Then
                                                                                                                                ' This uses the same "Name <address>" form as the To
                                                                                                                                ' address above.
                                                                                                                                MailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                ' An empty From display name leaves the From header
                                                                                                                                ' as the validated address alone.
                                                                                                                                MailMessage.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            'Specify the reply to email address
                                                                                                                            If (ReceivedReplyToEmailAddress <> "") Then
                                                                                                                                ' Reply-To is added as a raw header, and only when
                                                                                                                                ' an address was given. It uses the same "Name
                                                                                                                                ' <address>" form when a display name is present.
                                                                                                                                If (ReceivedReplyToDisplayName <> "") Then
                                                                                                                                    ' Both parts are joined as they are for To and From.
                                                                                                                                    ' For example, the name "Help" with reply-to address
                                                                                                                                    ' R gives the header value "Help <R>".
                                                                                                                                    MailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    ' An empty reply-to display name gives a header that
                                                                                                                                    ' holds only the reply-to address.
                                                                                                                                    MailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                            'Specify the header information
                                                                                                                            MailMessage.Headers.Add("X-Mailer", "Command Line SMTP - www.mailtool.example")

                                                                                                                            'Specify the message subject
                                                                                                                            If (ReceivedMessageSubject <> "") Then MailMessage.Subject = ReceivedMessageSubject

                                                                                                                            'Specify the body format
                                                                                                                            MailMessage.BodyFormat = Web.Mail.MailFormat.Html

                                                                                                                            'Specify the importance
                                                                                                                            If (ReceivedImportance.Trim.ToLower = "low") Then
                                                                                                                                ' Priority follows the validated importance, with
                                                                                                                                ' low, normal and high mapping one to one.
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.Low
                                                                                                                            ElseIf (ReceivedImportance.Trim.ToLower = "normal") Then
                                                                                                                                ' Normal matches inputs such as "Normal" or " normal
                                                                                                                                ' ", because the same Trim and ToLower are applied
                                                                                                                                ' as in validation.
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf (ReceivedImportance.Trim.ToLower = "high") Then
                                                                                                                                ' High priority is chosen for any casing of "high"
                                                                                                                                ' after trimming, for example "HIGH" or " High".
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                ' This is the fallback for any value other than the
                                                                                                                                ' three names, and it also gives Normal priority.
                                                                                                                                MailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            End If

                                                                                                                            'Specify the message body
                                                                                                                            MailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                                            'Specify the SMTP authentication fields
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "2")
                                                                                                                            ' The smtpauthenticate value of 2 on the line above
                                                                                                                            ' selects NTLM in the CDO configuration; 1 would be
                                                                                                                            ' basic and 0 anonymous. The username and password
                                                                                                                            ' added here are the credentials sent with it.
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            ' The password is added as a field value beside the
                                                                                                                            ' username from the line above. It is stored exactly
                                                                                                                            ' as received, and this code applies no trimming or
                                                                                                                            ' encoding to it.
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)
                                                                                                                            ' A value of true makes the connection use SSL. If the
                                                                                                                            ' server does not accept SSL on the chosen port, the
                                                                                                                            ' failure surfaces as an exception from Send, and
                                                                                                                            ' its text is kept in GlobalServerResponseString.
                                                                                                                            MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")

                                                                                                                            'Initialise variables
                                                                                                                            Dim AttachmentsAddedBoolean As Boolean = False
                                                                                                                            'Add attachments if required
                                                                                                                            If (ReceivedAttachmentsArrayList IsNot Nothing) Then
                                                                                                                                ' The attachment checks run again here, where each
                                                                                                                                ' file is actually attached. Any entry that fails
                                                                                                                                ' them, or whose MailAttachment cannot be created,
                                                                                                                                ' blocks the send, although the loop still goes on
                                                                                                                                ' through the remaining entries.
                                                                                                                                If (ReceivedAttachmentsArrayList.Count > 0) Then
                                                                                                                                    'Initialise variables
                                                                                                                                    Dim Counter1Integer As Integer = 0
                                                                                                                                    ' This flag is separate from
                                                                                                                                    ' AttachmentsNotSafeBoolean in the validation pass.
                                                                                                                                    ' It also records failures from creating or adding a
                                                                                                                                    ' MailAttachment, which the validation pass never
                                                                                                                                    ' attempts.
                                                                                                                                    Dim AttachmentNotAddedBoolean = False
                                                                                                                                    ' The loop bound is read from Count once, when the
                                                                                                                                    ' loop starts. The list is only read inside the
                                                                                                                                    ' loop, so the indexes run over the same range as in
                                                                                                                                    ' the validation pass.
                                                                                                                                    For Counter1Integer = 0 To ReceivedAttachmentsArrayList.Count - 1 Step 1
                                                                                                                                        'Check the path is valid
                                                                                                                                        If (ReceivedAttachmentsArrayList.Item(Counter1Integer) <> Nothing) Then
                                                                                                                                            ' Each entry is again compared with Nothing and the
                                                                                                                                            ' empty string before any path check, exactly as in
                                                                                                                                            ' the validation pass.
                                                                                                                                            If (ReceivedAttachmentsArrayList.Item(Counter1Integer) <> "") Then
                                                                                                                                                ' The path, filename and existence checks run in the
                                                                                                                                                ' same order as in the validation pass. An entry is
                                                                                                                                                ' attached only when all three succeed on this pass.
                                                                                                                                                If (GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(Counter1Integer)) = True) Then
                                                                                                                                                    'Check the filename is valid
                                                                                                                                                    If (GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(Counter1Integer))) = True) Then
                                                                                                                                                        'Check the file exists
                                                                                                                                                        If (GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(Counter1Integer)) = True) Then
                                                                                                                                                            'Add the attachment
                                                                                                                                                            Try
                                                                                                                                                                ' A failure on one file is caught here so the loop
                                                                                                                                                                ' can continue. The flag it sets still stops the
                                                                                                                                                                ' message from being sent.
                                                                                                                                                                MailMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList.Item(Counter1Integer)))
                                                                                                                                                            Catch ExceptionObject As Exception
                                                                                                                                                                ' The exception from creating or adding the
                                                                                                                                                                ' MailAttachment is discarded. Its message is not
                                                                                                                                                                ' copied into GlobalServerResponseString, so the
                                                                                                                                                                ' caller sees only the False result.
                                                                                                                                                                AttachmentNotAddedBoolean = True
                                                                                                                                                            End Try
                                                                                                                                                        Else
                                                                                                                                                            ' No file was found at the path at attach time, for
                                                                                                                                                            ' example because it was removed after the
                                                                                                                                                            ' validation pass accepted it. The entry is not
                                                                                                                                                            ' attached, and the send is blocked.
                                                                                                                                                            AttachmentNotAddedBoolean = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        ' The end filename failed IsFilenameValid on this
                                                                                                                                                        ' pass, so the entry is not attached and the send is
                                                                                                                                                        ' blocked.
                                                                                                                                                        AttachmentNotAddedBoolean = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' IsFilePathValid rejected the path on this pass, so
                                                                                                                                                    ' the entry is not attached and the send is blocked.
                                                                                                                                                    AttachmentNotAddedBoolean = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' This pairs with the empty-string test on the
                                                                                                                                                ' entry. The entry is not attached, and the send is
                                                                                                                                                ' blocked.
                                                                                                                                                AttachmentNotAddedBoolean = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' An entry equal to Nothing is not attached, and it
                                                                                                                                            ' blocks the send like any other failed entry.
                                                                                                                                            AttachmentNotAddedBoolean = True
                                                                                                                                        End If
                                                                                                                                    Next
                                                                                                                                    'Set the relevant success boolean
                                                                                                                                    If (AttachmentNotAddedBoolean = True) Then
                                                                                                                                        ' At least one entry was not attached, so Send is
                                                                                                                                        ' skipped. Any attachments already added stay on the
                                                                                                                                        ' MailMessage, which is not used again after the
                                                                                                                                        ' function returns.
                                                                                                                                        AttachmentsAddedBoolean = False
                                                                                                                                    Else
                                                                                                                                        ' Every entry was attached, so the message goes on
                                                                                                                                        ' to Send carrying all of them, in list order.
                                                                                                                                        AttachmentsAddedBoolean = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    ' An empty list blocks the send here as well,
                                                                                                                                    ' matching how the validation pass treats it.
                                                                                                                                    AttachmentsAddedBoolean = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' With no list there is nothing to attach, so
                                                                                                                                ' sending goes ahead.
                                                                                                                                AttachmentsAddedBoolean = True
                                                                                                                            End If
                                                                                                                            'Send the message if the attachments have been added successfully
                                                                                                                            If (AttachmentsAddedBoolean = True) Then
                                                                                                                                'Send the message
                                                                                                                                Try

                                                                                                                                    'Specify the port number
                                                                                                                                    If (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525") Then
                                                                                                                                        ' ToString on an Integer gives plain digits, so
                                                                                                                                        ' ToLower changes nothing here. For example, 587 is
                                                                                                                                        ' stored as the field value "587".
                                                                                                                                        MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                                    End If

                                                                                                                                    'Specify the SMTP server address
                                                                                                                                    System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress

                                                                                                                                    'Send the message
                                                                                                                                    System.Web.Mail.SmtpMail.Send(MailMessage)

                                                                                                                                    'Return a success message
                                                                                                                                    EmailSentBoolean = True

                                                                                                                                Catch ExceptionObject As Exception
                                                                                                                                    'Provide a response string if required
                                                                                                                                    If (ExceptionObject.Message.ToString <> Nothing) Then
                                                                                                                                        ' This repeats the test above, because Nothing and
                                                                                                                                        ' "" compare equal for a String. A blank exception
                                                                                                                                        ' message produces the "no SMTP response" text. A
                                                                                                                                        ' non-blank message produces a string like "Unable
                                                                                                                                        ' to send email." CRLF CRLF "The SMTP response
                                                                                                                                        ' was..." CRLF CRLF followed by the message text and
                                                                                                                                        ' a final CRLF.
                                                                                                                                        If (ExceptionObject.Message.ToString <> "") Then
                                                                                                                                            'Provide a string to hold the response
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ExceptionObject.Message.ToString & vbCrLf
                                                                                                                                        Else
                                                                                                                                            'Provide a string to hold the response
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        'Provide a string to hold the response
                                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                    End If

                                                                                                                                    'Return a failure message
                                                                                                                                    EmailSentBoolean = False
                                                                                                                                End Try
                                                                                                                            Else
                                                                                                                                ' When an attachment was not added, nothing is sent
                                                                                                                                ' and GlobalServerResponseString is left unchanged.
                                                                                                                                EmailSentBoolean = False
                                                                                                                            End If
                                                                                                                        Catch ExceptionObject As Exception
                                                                                                                            ' Exceptions raised while building the message or
                                                                                                                            ' adding fields end here, and the result is False.
                                                                                                                            EmailSentBoolean = False
                                                                                                                        End Try
                                                                                                                    Else
                                                                                                                        ' This pairs with the empty-string test on the
                                                                                                                        ' password. EmailSentBoolean is already False from
                                                                                                                        ' its initialiser, so this and each Else branch
                                                                                                                        ' below set the value that the final Return hands
                                                                                                                        ' back.
                                                                                                                        EmailSentBoolean = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' A password of Nothing ends here, after the
                                                                                                                    ' username has already passed all of its checks.
                                                                                                                    EmailSentBoolean = False
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' A username containing a space, tab, CR or LF ends
                                                                                                                ' here, for example one copied with a trailing
                                                                                                                ' newline.
                                                                                                                EmailSentBoolean = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' This pairs with the empty-string test on the
                                                                                                            ' username.
                                                                                                            EmailSentBoolean = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' A username of Nothing ends here, so the IndexOf
                                                                                                        ' calls are never reached for it.
                                                                                                        EmailSentBoolean = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' The attachment list failed validation. Neither the
                                                                                                    ' username nor the password is examined, and no
                                                                                                    ' MailMessage is created.
                                                                                                    EmailSentBoolean = False
                                                                                                End If
                                                                                            Else
                                                                                                ' This pairs with the empty-string test on the SMTP
                                                                                                ' server address.
                                                                                                EmailSentBoolean = False
                                                                                            End If
                                                                                        Else
                                                                                            ' A server address of Nothing ends here, before the
                                                                                            ' attachment list is examined.
                                                                                            EmailSentBoolean = False
                                                                                        End If
                                                                                    Else
                                                                                        ' Importance was present but, after trimming and
                                                                                        ' lower-casing, was not low, normal or high. For
                                                                                        ' example, "urgent" or "1" ends here.
                                                                                        EmailSentBoolean = False
                                                                                    End If
                                                                                Else
                                                                                    ' This pairs with the empty-string test on
                                                                                    ' importance.
                                                                                    EmailSentBoolean = False
                                                                                End If
                                                                            Else
                                                                                ' Importance of Nothing ends here, before Trim can
                                                                                ' be called on it.
                                                                                EmailSentBoolean = False
                                                                            End If
                                                                        Else
                                                                            ' This pairs with the empty-string test on the
                                                                            ' message body.
                                                                            EmailSentBoolean = False
                                                                        End If
                                                                    Else
                                                                        ' A body of Nothing or "" ends here. The subject has
                                                                        ' already passed by this point.
                                                                        EmailSentBoolean = False
                                                                    End If
                                                                Else
                                                                    ' A subject of Nothing ends here, even though an
                                                                    ' empty subject would have been accepted.
                                                                    EmailSentBoolean = False
                                                                End If
                                                            Else
                                                                ' The reply-to display name was non-empty and
                                                                ' IsForenameSurnameValid did not accept it. This
                                                                ' stops the send even when the reply-to address is
                                                                ' empty and the name would never be used.
                                                                EmailSentBoolean = False
                                                            End If
                                                        Else
                                                            ' A reply-to display name of Nothing ends here.
                                                            ' Callers without a reply-to name pass an empty
                                                            ' string instead.
                                                            EmailSentBoolean = False
                                                        End If
                                                    Else
                                                        ' A non-empty reply-to address that
                                                        ' IsEmailAddressValid did not accept ends here.
                                                        EmailSentBoolean = False
                                                    End If
                                                Else
                                                    ' A reply-to address of Nothing ends here. The empty
                                                    ' string is the value that means no Reply-To header.
                                                    EmailSentBoolean = False
                                                End If
                                            Else
                                                ' The From display name was non-empty and
                                                ' IsForenameSurnameValid did not accept it.
                                                EmailSentBoolean = False
                                            End If
                                        Else
                                            ' A From display name of Nothing ends here, while an
                                            ' empty one would have been accepted.
                                            EmailSentBoolean = False
                                        End If
                                    Else
                                        ' The From address was present but IsEmailAddressValid did
                                        ' not accept it.
                                        EmailSentBoolean = False
                                    End If
                                Else
                                    ' This pairs with the empty-string test on the From address.
                                    EmailSentBoolean = False
                                End If
                            Else
                                ' A From address of Nothing or "" ends here, because the <>
                                ' comparison treats the two alike.
                                EmailSentBoolean = False
                            End If
                        Else
                            ' The To display name was non-empty and IsForenameSurnameValid did not
                            ' accept it.
                            EmailSentBoolean = False
                        End If
                    Else
                        ' A To display name of Nothing ends here. An empty name is the way to send
                        ' without one.
                        EmailSentBoolean = False
                    End If
                Else
                    ' The To address was present but IsEmailAddressValid did not accept it, so no
                    ' other argument is examined.
                    EmailSentBoolean = False
                End If
            Else
                ' This pairs with the empty-string test on the To address.
                EmailSentBoolean = False
            End If
        Else
            ' A To address of Nothing or "" ends here, at the very first check. The function
            ' returns False without calling any GlobalLibraryDLL validator.
            EmailSentBoolean = False
        End If

        'Return success or failure
        Return EmailSentBoolean
    End Function

End Module
