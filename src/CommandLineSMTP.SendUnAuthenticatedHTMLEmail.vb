' Validates the arguments for one unauthenticated HTML email, builds a System.Web.Mail message
' from them with To, From, an optional Reply-To, subject, priority, body and file attachments, and
' hands it to the SMTP server the caller names. Control runs down a single deep chain of nested If
' tests, and each failed test falls into its matching Else, which returns False. Attachments are
' checked twice: once before the message exists, and again as each one is added. The module-level
' GlobalCommandLineSMTPPortNumber decides whether a port field is set on the message. On a send
' failure, the error text is written to GlobalServerResponseString for the caller to report.
Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.ServiceProcess
Imports System.DirectoryServices

Partial Module CommandLineSMTP

    ''' <summary>
    ''' Returns True only when SmtpMail.Send completes without an exception. Validation failures,
    ''' build exceptions and send exceptions all return False. Only a send exception writes
    ''' GlobalServerResponseString, so every other False path leaves that string as it was before
    ''' the call.
    ''' </summary>
    Private Function CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList) As Boolean

        ' CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K
        ' Created: 05-12-2015
        ' Last Updated: 02-04-2018

        ' Declare local variables.
        Dim CurrentIndex As Integer
        ' Created only inside the outer Try, after all argument checks and the first attachment
        ' pass have succeeded. No message object exists on any early False path.
        Dim MailObject As MailMessage
        ' AttachmentsAreValid holds the result of the first pass over the attachments and decides
        ' whether the message is built at all. The second pass sets AttachmentsAreAdded, which
        ' decides whether it is sent.
        Dim AttachmentsAreValid As Boolean
        ' Shared by both attachment passes and reset to False before each one. Any failing entry
        ' sets it, but the loops still run to the end, so one bad entry among many still marks the
        ' whole list as failed.
        Dim InvalidAttachmentFound As Boolean

        ' The email is treated as not sent until it has been sent successfully.
        CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False

        ' Perform tests to make sure all the parameters have valid values.
        If (ReceivedToEmailAddress <> Nothing) Then
            ' In Visual Basic, comparing a String with Nothing by <> treats Nothing as an empty
            ' string. This test and the one before it therefore both reject a null or empty
            ' recipient address.
            If (ReceivedToEmailAddress <> "") Then
                ' The format rule lives in IsEmailAddressValid. Only an address it accepts reaches
                ' the display-name tests.
                If (IsEmailAddressValid(ReceivedToEmailAddress) = True) Then
                    ' The display name must not be null but may be empty. An empty name later
                    ' makes the To line hold the bare address.
                    If (ReceivedToDisplayName IsNot Nothing) Then
                        ' A non-empty name must pass IsForenameSurnameValid. The Or with the
                        ' empty-string test lets "" through whatever that helper returns for it.
                        If (IsForenameSurnameValid(ReceivedToDisplayName) = True) Or (ReceivedToDisplayName = "") Then
                            ' The sender address goes through the same three checks as the
                            ' recipient: not Nothing, not empty, and accepted by
                            ' IsEmailAddressValid.
                            If (ReceivedFromEmailAddress <> Nothing) Then
                                If (ReceivedFromEmailAddress <> "") Then
                                    If (IsEmailAddressValid(ReceivedFromEmailAddress) = True) Then
                                        If (ReceivedFromDisplayName IsNot Nothing) Then
                                            ' Same rule as the recipient name: an empty string is
                                            ' allowed; otherwise IsForenameSurnameValid must
                                            ' accept it.
                                            If (IsForenameSurnameValid(ReceivedFromDisplayName) = True) Or (ReceivedFromDisplayName = "") Then
                                                ' Unlike To and From, the Reply-To address is
                                                ' optional. It must be non-null, but an empty string
                                                ' passes the next test and later means no Reply-To
                                                ' header is added.
                                                If (ReceivedReplyToEmailAddress IsNot Nothing) Then
                                                    ' A non-empty Reply-To address must pass
                                                    ' IsEmailAddressValid; the empty-string alternative
                                                    ' is what makes the header optional.
                                                    If (IsEmailAddressValid(ReceivedReplyToEmailAddress) = True) Or (ReceivedReplyToEmailAddress = "") Then
                                                        If (ReceivedReplyToDisplayName IsNot Nothing) Then
                                                            ' The Reply-To display name is validated even when
                                                            ' the Reply-To address is empty, although in that
                                                            ' case it is never placed in the message.
                                                            If (IsForenameSurnameValid(ReceivedReplyToDisplayName) = True) Or (ReceivedReplyToDisplayName = "") Then
                                                                ' The subject must be non-null, but its content is
                                                                ' not inspected. An empty subject is accepted and
                                                                ' simply leaves MailMessage.Subject unset.
                                                                If (ReceivedMessageSubject IsNot Nothing) Then

                                                                    ' Don't bother checking the Message Subject String.

                                                                    ' Check the Message Body String has not been left blank.
                                                                    If (ReceivedMessageBodyString <> Nothing) Then
                                                                        ' A body is required. A null or empty body string
                                                                        ' returns False before any message is built.
                                                                        If (ReceivedMessageBodyString <> "") Then

                                                                            ' Check the Importance String has not been left blank.
                                                                            If (ReceivedImportance <> Nothing) Then
                                                                                ' Importance is required. Null and empty values both
                                                                                ' fail here, before the value check below runs.
                                                                                If (ReceivedImportance <> "") Then

                                                                                    ' Check the Importance String has a valid value.
                                                                                    If (ReceivedImportance.Trim.ToLower = "low") Or (ReceivedImportance.Trim.ToLower = "normal") Or (ReceivedImportance.Trim.ToLower = "high") Then

                                                                                        ' Check the SMTP Server Address String has not been left blank.
                                                                                        If (ReceivedSMTPServerAddress <> Nothing) Then
                                                                                            ' Only emptiness is checked for the server address.
                                                                                            ' Whether the name resolves or a server answers is
                                                                                            ' discovered only when Send runs.
                                                                                            If (ReceivedSMTPServerAddress <> "") Then

                                                                                                ' Declare local variables for the section that iterates through the present attachments.
                                                                                                Dim ExistingAttachmentsArrayListCounter As Integer

                                                                                                ' Declare local variables for the section that checks whether all attachments actually exist.
                                                                                                Dim AttachmentsAreAdded As Boolean

                                                                                                ' Perform tests to make sure all the attachments are valid.
                                                                                                AttachmentsAreValid = False

                                                                                                ' Perform a test to check whether attachments have been specified.
                                                                                                If (ReceivedAttachmentsArrayList IsNot Nothing) Then
                                                                                                    ' A non-null list with no entries takes the Else
                                                                                                    ' path below and is treated as invalid, so an empty
                                                                                                    ' ArrayList makes the function return False. Passing
                                                                                                    ' Nothing instead means no attachments, and the
                                                                                                    ' email can still be sent.
                                                                                                    If (ReceivedAttachmentsArrayList.Count > 0) Then

                                                                                                        ' Iterate through each attachment.
                                                                                                        ExistingAttachmentsArrayListCounter = 0
                                                                                                        ' The first pass checks every entry without touching
                                                                                                        ' any message. An entry must be non-empty, be a
                                                                                                        ' valid path by IsFilePathValid, end in a filename
                                                                                                        ' that IsFilenameValid accepts once
                                                                                                        ' GetEndFilenameFromCompleteFilePath has extracted
                                                                                                        ' it, and exist according to
                                                                                                        ' DoesFileExistAtFullServerFilePath.
                                                                                                        InvalidAttachmentFound = False
                                                                                                        ' Walks indexes 0 to Count - 1. With three entries
                                                                                                        ' it checks indexes 0, 1 and 2, and it still visits
                                                                                                        ' index 2 even if index 0 has already failed.
                                                                                                        For ExistingAttachmentsArrayListCounter = 0 To (ReceivedAttachmentsArrayList.Count - 1) Step 1
                                                                                                            ' Every failing branch below sets the same flag. The
                                                                                                            ' order of the tests therefore decides only which
                                                                                                            ' helpers are called for an entry, not whether that
                                                                                                            ' entry fails.
                                                                                                            If (ReceivedAttachmentsArrayList.Item(ExistingAttachmentsArrayListCounter) <> Nothing) Then
                                                                                                                If (ReceivedAttachmentsArrayList.Item(ExistingAttachmentsArrayListCounter) <> "") Then
                                                                                                                    If (IsFilePathValid(ReceivedAttachmentsArrayList.Item(ExistingAttachmentsArrayListCounter)) = True) Then
                                                                                                                        If (IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(ExistingAttachmentsArrayListCounter))) = True) Then
                                                                                                                            ' An existing file takes the empty Then branch and
                                                                                                                            ' leaves the flag unchanged. Only a missing file
                                                                                                                            ' sets it here.
                                                                                                                            If (DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(ExistingAttachmentsArrayListCounter)) = True) Then
                                                                                                                            Else
                                                                                                                                InvalidAttachmentFound = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' Reached when the path is well formed but the
                                                                                                                            ' filename part at its end is rejected by
                                                                                                                            ' IsFilenameValid.
                                                                                                                            InvalidAttachmentFound = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        InvalidAttachmentFound = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    InvalidAttachmentFound = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' A null or empty entry fails at the first test, and
                                                                                                                ' none of the file helpers is called for it.
                                                                                                                InvalidAttachmentFound = True
                                                                                                            End If
                                                                                                        Next ' Increment the Existing Attachments ArrayList counter.

                                                                                                        ' Check whether an invalid attachment specification was present in the attachments array.
                                                                                                        If (InvalidAttachmentFound) Then
                                                                                                            ' With entries "a.txt" (present) and "b.txt"
                                                                                                            ' (missing), the flag is set at index 1, so the list
                                                                                                            ' is rejected and no message is built.
                                                                                                            AttachmentsAreValid = False
                                                                                                        Else
                                                                                                            ' Reached only when every entry passed all five
                                                                                                            ' checks.
                                                                                                            AttachmentsAreValid = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' The path for a non-null but empty list, which
                                                                                                        ' stops the email from being sent.
                                                                                                        AttachmentsAreValid = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' Nothing in place of a list means no attachments
                                                                                                    ' were requested, and that counts as valid.
                                                                                                    AttachmentsAreValid = True
                                                                                                End If ' Check whether attachments have been specified.

                                                                                                ' Check if the attachments are valid.
                                                                                                If (AttachmentsAreValid = True) Then
                                                                                                    ' Guards the building of the message. An exception
                                                                                                    ' while setting its fields or during the attachment
                                                                                                    ' pass returns False, through the outer Catch,
                                                                                                    ' without setting GlobalServerResponseString.
                                                                                                    Try
                                                                                                        MailObject = New System.Web.Mail.MailMessage

                                                                                                        ' If the email should be sent to a destination with a name associated with it then form the email With"DISPLAY_NAME <EMAIL>", else just add the email address...
                                                                                                        If (ReceivedToDisplayName <> "") Then
                                                                                                            MailObject.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                        Else
                                                                                                            MailObject.To = ReceivedToEmailAddress
                                                                                                        End If

                                                                                                        ' If the email comes from a source with a name associated with it then form the email With"DISPLAY_NAME <EMAIL>", else just add the email address...
                                                                                                        If (ReceivedFromDisplayName <> "") Then
                                                                                                            ' The From line follows the same rule as To: "Name
                                                                                                            ' <address>" when a name is given, otherwise the
                                                                                                            ' bare address.
                                                                                                            MailObject.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                        Else
                                                                                                            MailObject.From = ReceivedFromEmailAddress
                                                                                                        End If

                                                                                                        ' If the email should be sent to a destination with a name associated with it then form the email With"DISPLAY_NAME <EMAIL>", else just add the email address. Only add the reply to address if it is not blank.
                                                                                                        If (ReceivedReplyToEmailAddress <> "") Then
                                                                                                            If (ReceivedReplyToDisplayName <> "") Then
                                                                                                                MailObject.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                            Else
                                                                                                                MailObject.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                            End If
                                                                                                        End If
                                                                                                        ' Adds the same fixed X-Mailer header to every
                                                                                                        ' message built here.
                                                                                                        MailObject.Headers.Add("X-Mailer", "Command Line SMTP - www.mailsender.example")

                                                                                                        ' Check whether a subject has been specified.
                                                                                                        If (ReceivedMessageSubject <> "") Then
                                                                                                            MailObject.Subject = ReceivedMessageSubject
                                                                                                        End If

                                                                                                        ' Set the format of the email as HTML.
                                                                                                        MailObject.BodyFormat = System.Web.Mail.MailFormat.Html

                                                                                                        ' Set the priority of the email to be sent based on the importance received.
                                                                                                        If (ReceivedImportance.Trim.ToLower = "low") Then
                                                                                                            MailObject.Priority = System.Web.Mail.MailPriority.Low
                                                                                                        ElseIf (ReceivedImportance.Trim.ToLower = "normal") Then
                                                                                                            MailObject.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                        ElseIf (ReceivedImportance.Trim.ToLower = "high") Then
                                                                                                            MailObject.Priority = System.Web.Mail.MailPriority.High
                                                                                                        Else
                                                                                                            MailObject.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                        End If

                                                                                                        ' Construct the email...
                                                                                                        MailObject.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                        ' Check whether attachments have been specified.
                                                                                                        AttachmentsAreAdded = False
                                                                                                        If (ReceivedAttachmentsArrayList IsNot Nothing) Then
                                                                                                            If (ReceivedAttachmentsArrayList.Count > 0) Then

                                                                                                                ' Iterate through each attachment to check it exists and add it to the email.
                                                                                                                CurrentIndex = 0
                                                                                                                ' The second pass repeats every first-pass check for
                                                                                                                ' each entry at the moment it is attached, so a file
                                                                                                                ' removed after the first pass is still caught. An
                                                                                                                ' exception from creating or adding a MailAttachment
                                                                                                                ' is caught for that entry alone, marks the list as
                                                                                                                ' failed, and does not stop the loop.
                                                                                                                InvalidAttachmentFound = False
                                                                                                                For CurrentIndex = 0 To (ReceivedAttachmentsArrayList.Count - 1) Step 1
                                                                                                                    If (ReceivedAttachmentsArrayList.Item(CurrentIndex) <> Nothing) Then
                                                                                                                        If (ReceivedAttachmentsArrayList.Item(CurrentIndex) <> "") Then
                                                                                                                            If (IsFilePathValid(ReceivedAttachmentsArrayList.Item(CurrentIndex)) = True) Then
                                                                                                                                If (IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(CurrentIndex))) = True) Then
                                                                                                                                    If (DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(CurrentIndex)) = True) Then
                                                                                                                                        Try
                                                                                                                                            ' The MailAttachment is built from the full path
                                                                                                                                            ' string held in the list.
                                                                                                                                            MailObject.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList.Item(CurrentIndex)))
                                                                                                                                        Catch ex As Exception
                                                                                                                                            ' The exception itself is discarded and only the
                                                                                                                                            ' flag records it. The caller gets False with no
                                                                                                                                            ' detail in GlobalServerResponseString.
                                                                                                                                            InvalidAttachmentFound = True
                                                                                                                                        End Try
                                                                                                                                    Else
                                                                                                                                        InvalidAttachmentFound = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    InvalidAttachmentFound = True
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                InvalidAttachmentFound = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            InvalidAttachmentFound = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        InvalidAttachmentFound = True
                                                                                                                    End If
                                                                                                                Next ' Increment the counter.

                                                                                                                ' Check for whether any attachments in the attachments array were not valid.
                                                                                                                If (InvalidAttachmentFound) Then
                                                                                                                    ' Entries that did attach stay on the message
                                                                                                                    ' object, but because the flag is set the message is
                                                                                                                    ' never sent.
                                                                                                                    AttachmentsAreAdded = False
                                                                                                                Else
                                                                                                                    AttachmentsAreAdded = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' An empty list has already failed the first pass,
                                                                                                                ' so this keeps the same outcome if the list reaches
                                                                                                                ' here empty.
                                                                                                                AttachmentsAreAdded = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' No list means no attachments to add, so sending
                                                                                                            ' may go ahead.
                                                                                                            AttachmentsAreAdded = True
                                                                                                        End If

                                                                                                        ' Only send the email if all specified attachments were added.
                                                                                                        If (AttachmentsAreAdded = True) Then
                                                                                                            Try
                                                                                                                ' The port is matched by its string form. Only 26,
                                                                                                                ' 443, 465, 587 and 2525 cause the field to be
                                                                                                                ' added. Any other value, 25 included, leaves the
                                                                                                                ' port at the default of the underlying CDO sender.
                                                                                                                If (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587") Or (GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525") Then
                                                                                                                    ' Sets the CDO server-port configuration field on
                                                                                                                    ' this message only, passing the port as a string.
                                                                                                                    MailObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                End If

                                                                                                                ' *** Send the email. ***
                                                                                                                System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                ' No authentication fields are added to the message,
                                                                                                                ' so the server must accept the message without a
                                                                                                                ' login. Any exception here goes to the Catch below,
                                                                                                                ' not to the outer one.
                                                                                                                System.Web.Mail.SmtpMail.Send(MailObject)

                                                                                                                ' The email sent successfully so return true.
                                                                                                                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = True
                                                                                                            Catch ex As Exception

                                                                                                                ' Check whether a response code was received from the SMTP server.
                                                                                                                If (ex.Message.ToString <> Nothing) Then
                                                                                                                    If (ex.Message.ToString <> "") Then
                                                                                                                        ' The text starts with "Unable to send email.", then
                                                                                                                        ' a blank line, a heading line, another blank line
                                                                                                                        ' and the exception message, and it ends with a
                                                                                                                        ' single CRLF.
                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ex.Message.ToString & vbCrLf
                                                                                                                    Else
                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' The same text as the empty-message case, so a null
                                                                                                                    ' and an empty message read the same to the caller.
                                                                                                                    GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                End If

                                                                                                                ' There was an error, so the email failed to send.
                                                                                                                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                                            End Try
                                                                                                        Else
                                                                                                            ' Reached when any attachment failed the second
                                                                                                            ' pass. Nothing was sent and
                                                                                                            ' GlobalServerResponseString is left untouched.
                                                                                                            CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                                        End If
                                                                                                    Catch ex As Exception
                                                                                                        ' Catches errors raised while building the message
                                                                                                        ' or attaching files, outside the inner Try around
                                                                                                        ' the send.
                                                                                                        CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                                    End Try
                                                                                                Else
                                                                                                    ' First-pass attachment failure, including an empty
                                                                                                    ' attachment list.
                                                                                                    CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                                End If
                                                                                            Else
                                                                                                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                            End If
                                                                                        Else
                                                                                            ' The server address was null or empty.
                                                                                            CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                        End If
                                                                                    Else
                                                                                        ' The importance was not low, normal or high after
                                                                                        ' trimming and lower-casing.
                                                                                        CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                    End If
                                                                                Else
                                                                                    CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                                End If
                                                                            Else
                                                                                ' The importance was null or empty.
                                                                                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                            End If
                                                                        Else
                                                                            CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                        End If
                                                                    Else
                                                                        ' The message body was null or empty.
                                                                        CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                    End If
                                                                Else
                                                                    ' The subject was null. An empty subject would have
                                                                    ' been accepted.
                                                                    CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                                End If
                                                            Else
                                                                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                            End If
                                                        Else
                                                            CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                        End If
                                                    Else
                                                        ' A non-empty Reply-To address that
                                                        ' IsEmailAddressValid rejected.
                                                        CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                    End If
                                                Else
                                                    ' A null Reply-To address. Callers wanting no
                                                    ' Reply-To must pass an empty string, not Nothing.
                                                    CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                                End If
                                            Else
                                                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                            End If
                                        Else
                                            CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                        End If
                                    Else
                                        ' The sender address failed the format check.
                                        CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                    End If
                                Else
                                    CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                                End If
                            Else
                                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                            End If
                        Else
                            ' The recipient display name was non-empty and rejected by
                            ' IsForenameSurnameValid.
                            CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                        End If
                    Else
                        CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                    End If
                Else
                    ' The recipient address failed IsEmailAddressValid.
                    CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
                End If
            Else
                CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
            End If
        Else
            ' The recipient address was null or empty; this is the first check made, so no other
            ' argument was examined.
            CLSMTPSendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K = False
        End If

    End Function

End Module
