' Sends a plain-text email over SSL with username and password authentication, returning True only
' when the send call completes without an exception. It first validates every input in a deep
' chain of nested checks: addresses, optional display names, subject, body, importance, server,
' attachment paths and credentials. Any failure returns False without building a message. It then
' builds a System.Web.Mail message with CDO configuration fields for authentication and SSL,
' attaches each file again, and hands the message to SmtpMail with the server address. It reads
' the module-level port setting and, on a send exception only, writes a readable error into the
' module-level server response string for the caller to show.
Partial Module CommandLineSMTP

    Private Function CLSMTPSendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean
        ' Summary:
        '     This function attempts to send an SSL encrypted plain-text email to the
        '     specified email address with the specified display name from the specified
        '     email address with the specified display name, with the specified reply-to
        '     address and display name and the specified importance using the specified
        '     SMTP server with the specified username and password authentication
        '     credentials (NTLM) and the specified array of attachments.
        '     True means the email was sent successfully, false means the email was not sent
        '     successfully.

        ' Declare Function Variables
        Dim ReturnValue As Boolean

        ' Initialise Variables
        ReturnValue = False

        ' Check to see that all incoming data has been supplied, rather than null values
        If ReceivedToEmailAddress <> Nothing Then
            ' In Visual Basic a string compared with Nothing is treated as an empty string, so
            ' this test and the one above it both reject null and empty recipient addresses alike;
            ' only a non-empty address reaches the format check.
            If ReceivedToEmailAddress <> "" Then
                ' The recipient address must pass IsEmailAddressValid before any other argument is
                ' examined, so an invalid recipient short-circuits the whole chain to the final
                ' Return with ReturnValue False.
                If IsEmailAddressValid(ReceivedToEmailAddress) = True Then

                    ' The recipient display name is optional but must not be null: IsNot Nothing
                    ' rejects a null reference, while an empty string is allowed through and later
                    ' means the bare address is used.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' Or does not short-circuit, so IsForenameSurnameValid is called even for
                        ' an empty name; the name passes if it is either empty or accepted by that
                        ' check, for example "" passes and "Jane Smith" passes only if the
                        ' validator accepts it.
                        If IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then

                            ' Check to see that the email from address is valid
                            If ReceivedFromEmailAddress <> Nothing Then
                                ' The sender address follows the same rule as the recipient: null
                                ' and empty are both rejected here, and a non-empty value must
                                ' then pass IsEmailAddressValid.
                                If ReceivedFromEmailAddress <> "" Then
                                    If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then

                                        ' The sender display name, like the recipient's, must be a
                                        ' non-null string, with empty meaning that no display name
                                        ' is added to the From value.
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            ' An empty sender name is accepted without regard to
                                            ' the validator's result; a non-empty one must satisfy
                                            ' IsForenameSurnameValid.
                                            If IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then

                                                ' Unlike the To and From addresses, the reply-to
                                                ' address is optional: it must not be null, but an
                                                ' empty string is accepted and later means no
                                                ' Reply-To header is written.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    ' A reply-to address is accepted if it is empty or
                                                    ' passes IsEmailAddressValid; a non-empty but
                                                    ' malformed address sends the call to the False
                                                    ' branch.
                                                    If IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        ' The reply-to display name must be non-null even
                                                        ' when the reply-to address is empty, so callers
                                                        ' with no reply-to must still pass empty strings for
                                                        ' both.
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' A non-empty reply-to display name is validated
                                                            ' here even though it is only used when the reply-to
                                                            ' address is also non-empty.
                                                            If IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then

                                                                ' Check to see that a message subject has been supplied
                                                                If ReceivedMessageSubject IsNot Nothing Then

                                                                    ' Check that there is a message body
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        ' The message body is mandatory: null and empty
                                                                        ' bodies are both rejected, unlike the subject,
                                                                        ' which only has to be non-null.
                                                                        If ReceivedMessageBodyString <> "" Then

                                                                            ' Importance is checked with early Return False
                                                                            ' statements rather than by setting ReturnValue, so
                                                                            ' a bad importance leaves the function at once; the
                                                                            ' server, attachment and credential checks below are
                                                                            ' not run.
                                                                            If ReceivedImportance <> Nothing Then
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Trim and ToLower make the match case-insensitive
                                                                                    ' and ignore surrounding spaces, so " HIGH " is
                                                                                    ' accepted as "high", while a value such as "urgent"
                                                                                    ' falls to the Else and returns False.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        ' Continue
                                                                                    Else
                                                                                        ' Returns at once for an importance value outside
                                                                                        ' low, normal and high; GlobalServerResponseString
                                                                                        ' is not updated on this path.
                                                                                        Return False
                                                                                    End If
                                                                                Else
                                                                                    ' An empty importance string is rejected here rather
                                                                                    ' than being treated as normal.
                                                                                    Return False
                                                                                End If
                                                                            Else
                                                                                ' A null importance also ends the call immediately
                                                                                ' with False.
                                                                                Return False
                                                                            End If

                                                                            ' Check that the smtp server address is not Nothing
                                                                            If ReceivedSMTPServerAddress <> Nothing Then
                                                                                ' The SMTP server address must be non-empty; it is
                                                                                ' not checked for format here and is used verbatim
                                                                                ' as the server later.
                                                                                If ReceivedSMTPServerAddress <> "" Then

                                                                                    ' Check that the array if attachments is valid
                                                                                    Dim CheckingAttachmentsSucceeded As Boolean
                                                                                    ' Starts as False so that every branch below must
                                                                                    ' set it explicitly; only a null list or a non-empty
                                                                                    ' list with no bad entry leaves it True.
                                                                                    CheckingAttachmentsSucceeded = False
                                                                                    ' A null attachment list means no attachments and is
                                                                                    ' accepted; this is the only way to send without
                                                                                    ' attachments, because a non-null empty list is
                                                                                    ' treated as a failure just below.
                                                                                    If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                        ' A list that exists but has zero items sets
                                                                                        ' CheckingAttachmentsSucceeded to False, so the
                                                                                        ' caller must pass Nothing, not an empty ArrayList,
                                                                                        ' when there are no files.
                                                                                        If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                            Dim AttachmentCounter As Integer
                                                                                            AttachmentCounter = 0
                                                                                            Dim FoundAttachmentsFailure As Boolean
                                                                                            FoundAttachmentsFailure = False
                                                                                            ' Every entry is checked; a failure does not stop
                                                                                            ' the loop, it only sets the shared flag, so a
                                                                                            ' single bad path among many still rejects the whole
                                                                                            ' list.
                                                                                            For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                ' Each entry must be non-null and non-empty, a valid
                                                                                                ' path, have a valid end filename and exist on disk;
                                                                                                ' any failed step marks the list as failed.
                                                                                                If ReceivedAttachmentsArrayList(AttachmentCounter) <> Nothing Then
                                                                                                    If ReceivedAttachmentsArrayList(AttachmentCounter) <> "" Then
                                                                                                        ' The whole path is checked with IsFilePathValid
                                                                                                        ' first, then only the last filename part, as taken
                                                                                                        ' by GetEndFilenameFromCompleteFilePath, is checked
                                                                                                        ' with IsFilenameValid.
                                                                                                        If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                            ' Check that the filename of the attachment is valid
                                                                                                            If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentCounter))) = True Then
                                                                                                                ' Check that the file exists at the specified path
                                                                                                                If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentCounter)) = False Then
                                                                                                                    ' Marks the list as failed when the file is missing;
                                                                                                                    ' the loop continues through the remaining entries.
                                                                                                                    FoundAttachmentsFailure = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' A path whose final filename part is rejected by
                                                                                                                ' IsFilenameValid fails the list.
                                                                                                                FoundAttachmentsFailure = True
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' An entry rejected by IsFilePathValid fails the
                                                                                                            ' list before its filename or existence is checked.
                                                                                                            FoundAttachmentsFailure = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' An empty-string entry fails the list.
                                                                                                        FoundAttachmentsFailure = True
                                                                                                    End If
                                                                                                Else
                                                                                                    ' A null entry fails the list.
                                                                                                    FoundAttachmentsFailure = True
                                                                                                End If
                                                                                            Next

                                                                                            ' Turns the accumulated flag into the check result:
                                                                                            ' for example, with three entries where only the
                                                                                            ' second file is missing, the flag is True after the
                                                                                            ' loop and the result is False.
                                                                                            If FoundAttachmentsFailure = True Then
                                                                                                CheckingAttachmentsSucceeded = False
                                                                                            Else
                                                                                                CheckingAttachmentsSucceeded = True
                                                                                            End If
                                                                                        Else
                                                                                            ' The empty-list case ends here as a failure.
                                                                                            CheckingAttachmentsSucceeded = False
                                                                                        End If
                                                                                    Else
                                                                                        ' The null-list case succeeds, meaning the message
                                                                                        ' is sent without attachments.
                                                                                        CheckingAttachmentsSucceeded = True
                                                                                    End If

                                                                                    ' Credentials are only examined after the
                                                                                    ' attachments pass, so a bad attachment list ends
                                                                                    ' the call with False whatever the username and
                                                                                    ' password are.
                                                                                    If CheckingAttachmentsSucceeded = True Then

                                                                                        ' Check that the username, and password have been supplied as an arguement
                                                                                        If ReceivedUsername <> Nothing Then
                                                                                            ' Both null and empty usernames are rejected by this
                                                                                            ' and the previous test.
                                                                                            If ReceivedUsername <> "" Then
                                                                                                ' The username may not contain a space, tab, CR-LF
                                                                                                ' pair, lone CR or lone LF; for example "user name"
                                                                                                ' or a value ending in a line break is rejected
                                                                                                ' before it is passed to the mail system.
                                                                                                If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(ControlChars.NewLine) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then
                                                                                                    ' The password must be non-empty, but unlike the
                                                                                                    ' username its characters are not checked, so spaces
                                                                                                    ' and other characters pass through unchanged.
                                                                                                    If ReceivedPassword <> Nothing Then
                                                                                                        If ReceivedPassword <> "" Then
                                                                                                            ' Everything from building the message to sending it
                                                                                                            ' runs inside this Try; an exception outside the
                                                                                                            ' inner send Try, such as while setting a field,
                                                                                                            ' lands in the outer Catch and returns False without
                                                                                                            ' setting GlobalServerResponseString.
                                                                                                            Try
                                                                                                                ' Create a new email message
                                                                                                                Dim NewMailMessage As System.Web.Mail.MailMessage
                                                                                                                ' The message object is created only after all
                                                                                                                ' validation has passed, so rejected input never
                                                                                                                ' allocates a message.
                                                                                                                NewMailMessage = New System.Web.Mail.MailMessage

                                                                                                                ' Set the to email from address
                                                                                                                If ReceivedToDisplayName <> "" Then
                                                                                                                    ' With a display name the To value takes the form
                                                                                                                    ' Name <address>, for example "Jane Smith
                                                                                                                    ' <jane@host>"; with an empty name only the bare
                                                                                                                    ' address is used.
                                                                                                                    NewMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                Else
                                                                                                                    NewMailMessage.To = ReceivedToEmailAddress
                                                                                                                End If

                                                                                                                ' Set the from email from address
                                                                                                                If ReceivedFromDisplayName <> "" Then
                                                                                                                    ' The From value is built the same way as To: Name
                                                                                                                    ' <address> when a sender display name is given, or
                                                                                                                    ' the bare address otherwise.
                                                                                                                    NewMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                Else
                                                                                                                    NewMailMessage.From = ReceivedFromEmailAddress
                                                                                                                End If

                                                                                                                ' Check that the email reply-to address is not Nothing
                                                                                                                If ReceivedReplyToEmailAddress <> "" Then
                                                                                                                    If ReceivedReplyToDisplayName <> "" Then
                                                                                                                        ' Reply-To is written as a raw header string rather
                                                                                                                        ' than through a message property, using the same
                                                                                                                        ' Name <address> form as To and From.
                                                                                                                        NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                    Else
                                                                                                                        ' With no reply-to display name the header holds
                                                                                                                        ' just the address.
                                                                                                                        NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                    End If
                                                                                                                End If

                                                                                                                ' Add the mailer details
                                                                                                                NewMailMessage.Headers.Add("X-Mailer", "Command Line SMTP - www.mailsender.example")

                                                                                                                ' Set the email subject
                                                                                                                If ReceivedMessageSubject <> "" Then
                                                                                                                    NewMailMessage.Subject = ReceivedMessageSubject
                                                                                                                End If

                                                                                                                ' Set the email message body format to TEXT
                                                                                                                NewMailMessage.BodyFormat = Web.Mail.MailFormat.Text

                                                                                                                ' Set the priority of the message
                                                                                                                If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                    ' Low importance maps to the library's Low priority
                                                                                                                    ' value.
                                                                                                                    NewMailMessage.Priority = Web.Mail.MailPriority.Low
                                                                                                                ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                    NewMailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                    ' High importance maps to the library's High
                                                                                                                    ' priority value.
                                                                                                                    NewMailMessage.Priority = Web.Mail.MailPriority.High
                                                                                                                Else
                                                                                                                    NewMailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                End If

                                                                                                                ' Pass the email message body to the message along with a header footer
                                                                                                                NewMailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                                ' Use NTLM authentication with the username and password
                                                                                                                Const cdoNTLM As String = "2"
                                                                                                                ' The authentication mode field must be set
                                                                                                                ' alongside the username and password fields for the
                                                                                                                ' credentials to be used.
                                                                                                                NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", cdoNTLM)
                                                                                                                ' The servers login name
                                                                                                                NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                ' The servers login password
                                                                                                                NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)
                                                                                                                ' Send using ssl
                                                                                                                NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")

                                                                                                                ' Attach the attachments if there are any to be attached
                                                                                                                Dim AttachmentsAddedSuccessfully As Boolean
                                                                                                                ' Attachments are checked a second time and added
                                                                                                                ' here; starting at False means every branch below
                                                                                                                ' must set the result explicitly.
                                                                                                                AttachmentsAddedSuccessfully = False
                                                                                                                ' A null list again means no attachments and leads
                                                                                                                ' to the send; an empty list was already rejected
                                                                                                                ' earlier, so it cannot reach this point.
                                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                                        Dim AttachmentCounter As Integer
                                                                                                                        AttachmentCounter = 0
                                                                                                                        Dim FoundAttachmentsFailure As Boolean
                                                                                                                        FoundAttachmentsFailure = False
                                                                                                                        ' Every entry is re-validated, because a file that
                                                                                                                        ' existed during the first check may have been
                                                                                                                        ' removed or moved before the message is built.
                                                                                                                        For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                            If ReceivedAttachmentsArrayList(AttachmentCounter) <> Nothing Then
                                                                                                                                If ReceivedAttachmentsArrayList(AttachmentCounter) <> "" Then
                                                                                                                                    If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                                        ' Check that the filename of the attachment is valid
                                                                                                                                        If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentCounter))) = True Then
                                                                                                                                            ' Check that the file exists at the specified path
                                                                                                                                            If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                                                ' Each attachment is added in its own Try, so a
                                                                                                                                                ' failure to create or add one attachment marks the
                                                                                                                                                ' flag and the loop still moves on to the next
                                                                                                                                                ' entry.
                                                                                                                                                Try
                                                                                                                                                    ' Attach the correct file to the email message
                                                                                                                                                    NewMailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList(AttachmentCounter)))
                                                                                                                                                Catch ex As Exception
                                                                                                                                                    ' An exception while attaching counts as an
                                                                                                                                                    ' attachment failure, and the message will not be
                                                                                                                                                    ' sent.
                                                                                                                                                    FoundAttachmentsFailure = True
                                                                                                                                                End Try
                                                                                                                                            Else
                                                                                                                                                ' A file that no longer exists at this stage fails
                                                                                                                                                ' the attachment step even though it passed the
                                                                                                                                                ' first check.
                                                                                                                                                FoundAttachmentsFailure = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' A filename that fails IsFilenameValid here also
                                                                                                                                            ' fails the attachment step.
                                                                                                                                            FoundAttachmentsFailure = True
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        ' A path that fails IsFilePathValid here also fails
                                                                                                                                        ' the attachment step.
                                                                                                                                        FoundAttachmentsFailure = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    ' An empty entry fails the attachment step.
                                                                                                                                    FoundAttachmentsFailure = True
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' A null entry fails the attachment step.
                                                                                                                                FoundAttachmentsFailure = True
                                                                                                                            End If
                                                                                                                        Next
                                                                                                                        ' The message is sent only if every listed file was
                                                                                                                        ' attached; a partial set is never sent.
                                                                                                                        If FoundAttachmentsFailure = True Then
                                                                                                                            ' There was an attachment failure
                                                                                                                            AttachmentsAddedSuccessfully = False
                                                                                                                        Else
                                                                                                                            ' There was no attachment failure
                                                                                                                            AttachmentsAddedSuccessfully = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' An empty list, which the first check already
                                                                                                                        ' rejects, is also treated as a failure here.
                                                                                                                        AttachmentsAddedSuccessfully = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' There are no attachments to add
                                                                                                                    AttachmentsAddedSuccessfully = True
                                                                                                                End If

                                                                                                                ' If there was no attachment failure, send the email message
                                                                                                                If AttachmentsAddedSuccessfully = True Then

                                                                                                                    ' This inner Try is the only place where a failure
                                                                                                                    ' records a message in GlobalServerResponseString.
                                                                                                                    Try
                                                                                                                        ' Only set the port number if the port number is not the stanard port 25 port
                                                                                                                        ' The reason for this is that some SMTP servers will throw an error if the port number
                                                                                                                        ' is specified in the server field and again in the port field even if the port number is the same
                                                                                                                        ' Common email ports to use are 26, 587,25,443,465,2525 or the commonly standard port 25
                                                                                                                        If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                                                                                                                            ' The port value is stored as its lowercased string
                                                                                                                            ' form, matching how the configuration fields hold
                                                                                                                            ' their other values.
                                                                                                                            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                        End If

                                                                                                                        ' SmtpServer is a Shared property of SmtpMail, so it
                                                                                                                        ' is set right before Send; the value is
                                                                                                                        ' process-wide, not tied to this message.
                                                                                                                        System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                        ' Send raises an exception on failure, so reaching
                                                                                                                        ' the next line means the library reported no error.
                                                                                                                        System.Web.Mail.SmtpMail.Send(NewMailMessage)
                                                                                                                        ' This is the only place in the function that sets
                                                                                                                        ' the result to True.
                                                                                                                        ReturnValue = True
                                                                                                                    Catch ex As Exception
                                                                                                                        ' The exception text, when present, is placed in
                                                                                                                        ' GlobalServerResponseString after a fixed heading
                                                                                                                        ' and blank lines so the caller can show the
                                                                                                                        ' server's reply.
                                                                                                                        If ex.Message.ToString <> Nothing Then
                                                                                                                            If ex.Message.ToString <> "" Then
                                                                                                                                ' For an exception message "Authentication failed"
                                                                                                                                ' the stored string is the heading, two line breaks,
                                                                                                                                ' "The SMTP response was...", two line breaks, the
                                                                                                                                ' exception text and a final line break.
                                                                                                                                GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ex.Message.ToString & vbCrLf
                                                                                                                            Else
                                                                                                                                ' An empty exception message is reported as no SMTP
                                                                                                                                ' response.
                                                                                                                                GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' A null exception message is reported the same way
                                                                                                                            ' as an empty one.
                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                        End If
                                                                                                                        ' Every send exception returns False after the
                                                                                                                        ' response string has been set.
                                                                                                                        ReturnValue = False
                                                                                                                    End Try
                                                                                                                Else
                                                                                                                    'There was an attachment failure
                                                                                                                    ReturnValue = False
                                                                                                                End If
                                                                                                            Catch ex As Exception
                                                                                                                ' The outer Catch covers failures while building the
                                                                                                                ' message and returns False without a response
                                                                                                                ' string.
                                                                                                                ReturnValue = False
                                                                                                            End Try
                                                                                                        Else
                                                                                                            ' Do not attempt to send the message
                                                                                                            ReturnValue = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' Do not attempt to send the message
                                                                                                        ReturnValue = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' Do not attempt to send the message
                                                                                                    ReturnValue = False
                                                                                                End If
                                                                                            Else
                                                                                                ' Do not attempt to send the message
                                                                                                ReturnValue = False
                                                                                            End If
                                                                                        Else
                                                                                            ' Do not attempt to send the message
                                                                                            ReturnValue = False
                                                                                        End If
                                                                                    Else
                                                                                        ' Do not attempt to send the message
                                                                                        ReturnValue = False
                                                                                    End If
                                                                                Else
                                                                                    ' Do not attempt to send the message
                                                                                    ReturnValue = False
                                                                                End If
                                                                            Else
                                                                                ' Do not attempt to send the message
                                                                                ReturnValue = False
                                                                            End If
                                                                        Else
                                                                            ' Do not attempt to send the message
                                                                            ReturnValue = False
                                                                        End If
                                                                    Else
                                                                        ' Do not attempt to send the message
                                                                        ReturnValue = False
                                                                    End If
                                                                Else
                                                                    ' Do not attempt to send the message
                                                                    ReturnValue = False
                                                                End If
                                                            Else
                                                                ' Do not attempt to send the message
                                                                ReturnValue = False
                                                            End If
                                                        Else
                                                            ' Do not attempt to send the message
                                                            ReturnValue = False
                                                        End If
                                                    Else
                                                        ' Do not attempt to send the message
                                                        ReturnValue = False
                                                    End If
                                                Else
                                                    ' Do not attempt to send the message
                                                    ReturnValue = False
                                                End If
                                            Else
                                                ' Do not attempt to send the message
                                                ReturnValue = False
                                            End If
                                        Else
                                            ' Do not attempt to send the message
                                            ReturnValue = False
                                        End If
                                    Else
                                        ' Do not attempt to send the message
                                        ReturnValue = False
                                    End If
                                Else
                                    ' Do not attempt to send the email message
                                    ReturnValue = False
                                End If
                            Else
                                ' Do not attempt to send the email message
                                ReturnValue = False
                            End If

                        Else
                            ' Do not attempt to send the message
                            ReturnValue = False
                        End If
                    Else
                        ' Do not attempt to send the message
                        ReturnValue = False
                    End If
                Else
                    ' Do not attempt to send the email message
                    ReturnValue = False
                End If
            Else
                ' Do not attempt to send the email message
                ReturnValue = False
            End If
        Else
            ' Do not attempt to send the email message
            ReturnValue = False
        End If

        ' This is the single exit for every path except the importance checks, which return False
        ' directly; ReturnValue is True only when Send completed.
        Return ReturnValue
    End Function

End Module
