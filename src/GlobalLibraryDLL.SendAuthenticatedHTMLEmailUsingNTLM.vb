' Sends one HTML email through an SMTP server, authenticating with a username and password, and
' reports success as a Boolean instead of throwing. The single shared method works in three
' stages. First, a deep chain of nested checks validates every argument and every attachment path,
' with each failed check setting the result to False. Next, it builds a System.Web.Mail
' MailMessage, repeats the attachment checks while attaching the files, and adds the CDO
' authentication fields. Last, it sets the shared SmtpMail server and sends the message inside a
' lock, so that other threads locking on the same type cannot change the server in between.
Imports System.Web.Mail

Partial Public Class GlobalLibraryDLL

    ''' <summary>
    ''' Returns True only when SmtpMail.Send returns without an exception. Any rejected argument,
    ''' rejected attachment or exception while building or sending gives False, and no error detail
    ''' reaches the caller. The To and From addresses are required. The display names and the
    ''' Reply-To address may be empty strings but not Nothing. The subject may be empty but not
    ''' Nothing. The body, importance, server, username and password must be non-empty. The
    ''' attachment list may be Nothing, meaning no attachments.
    ''' </summary>
    Public Shared Function SendAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        'Purpose:- To send an authenticated HTML email via SMTP to ReceivedToEmailAddress, with ReceivedToDisplayName as the displayed name of the person receiving the email, with an importance level given by ReceivedImportance ("low", "normal" or "high"), authenticating against the SMTP server with ReceivedUsername and ReceivedPassword. Returns True if the email was sent.

        'Example:- Dim NewArraylist As New ArrayList : NewArraylist.Add("\InsertAttachmentDirectoryHere\Directory\exampleattachment.txt") : MsgBox(GlobalLibraryDLL.SendAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M("recipient@mail.example", "Alex Sample", "sender@mail.example", "Sam Sample", "recipient@mail.example", "Alex Sample", "Test", "high", "Hello", "smtp.mail.example", NewArraylist, "myusername", "mypassword"))
        Dim MailMessage As MailMessage
        ' AttachmentsOkayToAdd is computed twice: once during validation, before any message
        ' exists, and again while the files are attached. The second result alone decides whether
        ' the message is sent.
        Dim IsEmailSent, AttachmentsOkayToAdd As Boolean

        'Initialise Variables:-
        IsEmailSent = False

        'Carry out checks on variables:-
        If ReceivedToEmailAddress <> Nothing AndAlso ReceivedToEmailAddress <> "" Then
            ' Checks run outermost first, and the first failure ends the whole chain. For example,
            ' an invalid To address is rejected before the From fields are looked at.
            If IsEmailAddressValid(ReceivedToEmailAddress) Then
                ' Nothing and an empty string are treated differently for display names. Nothing
                ' is rejected, while an empty string passes and later leaves the address without a
                ' display name.
                If ReceivedToDisplayName IsNot Nothing Then
                    ' With Or, both sides are evaluated, so IsForenameSurnameValid is also called
                    ' when the name is empty. An empty name passes whatever that call returns.
                    If IsForenameSurnameValid(ReceivedToDisplayName) Or ReceivedToDisplayName = "" Then
                        If ReceivedFromEmailAddress <> Nothing AndAlso ReceivedFromEmailAddress <> "" Then
                            If IsEmailAddressValid(ReceivedFromEmailAddress) Then
                                If ReceivedFromDisplayName IsNot Nothing Then
                                    If IsForenameSurnameValid(ReceivedFromDisplayName) Or ReceivedFromDisplayName = "" Then
                                        ' Reply-To is optional. An empty string passes and means
                                        ' no Reply-To header is added, but Nothing is rejected.
                                        If ReceivedReplyToEmailAddress IsNot Nothing Then
                                            If IsEmailAddressValid(ReceivedReplyToEmailAddress) Or ReceivedReplyToEmailAddress = "" Then
                                                If ReceivedReplyToDisplayName IsNot Nothing Then
                                                    If IsForenameSurnameValid(ReceivedReplyToDisplayName) Or ReceivedReplyToDisplayName = "" Then
                                                        ' The subject only has to be non-Nothing. An empty
                                                        ' subject passes, and the message's Subject is
                                                        ' simply left unset later.
                                                        If ReceivedMessageSubject IsNot Nothing Then
                                                            If ReceivedMessageBodyString <> Nothing AndAlso ReceivedMessageBodyString <> "" Then
                                                                If ReceivedImportance <> Nothing AndAlso ReceivedImportance <> "" Then
                                                                    ' Importance is matched after trimming and
                                                                    ' lowercasing. For example, " High " becomes "high"
                                                                    ' and passes, while "urgent" fails the whole send.
                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                        If ReceivedSMTPServerAddress <> Nothing AndAlso ReceivedSMTPServerAddress <> "" Then
                                                                            'Carry out checks for any attachments to be added to the email:-
                                                                            AttachmentsOkayToAdd = False
                                                                            ' A Nothing list counts as no attachments and is
                                                                            ' accepted. A list object with zero items is
                                                                            ' rejected below, so callers without attachments
                                                                            ' must pass Nothing rather than an empty ArrayList.
                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                    Dim AttachmentCounter As Integer = 0
                                                                                    Dim ThereIsAProblemWithOneofTheAttachments As Boolean = False
                                                                                    ' The loop does not stop at the first bad entry. It
                                                                                    ' checks every item, and a single failing item marks
                                                                                    ' the whole list as failed. For each item to pass,
                                                                                    ' it must be a non-empty value, pass
                                                                                    ' IsFilePathValid, have its end filename pass
                                                                                    ' IsFilenameValid, and have
                                                                                    ' DoesFileExistAtFullServerFilePath return True.
                                                                                    For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                        ' Items come from an untyped ArrayList, so they are
                                                                                        ' compared and passed on as objects. Items that are
                                                                                        ' Nothing or empty count as a problem instead of
                                                                                        ' being skipped.
                                                                                        If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> Nothing AndAlso ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> "" Then
                                                                                            If IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) Then
                                                                                                If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter))) Then
                                                                                                    If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) Then
                                                                                                        'Do nothing - continue sending email:-
                                                                                                    Else
                                                                                                        ThereIsAProblemWithOneofTheAttachments = True
                                                                                                    End If
                                                                                                Else
                                                                                                    ThereIsAProblemWithOneofTheAttachments = True
                                                                                                End If
                                                                                            Else
                                                                                                ThereIsAProblemWithOneofTheAttachments = True
                                                                                            End If
                                                                                        Else
                                                                                            ThereIsAProblemWithOneofTheAttachments = True
                                                                                        End If
                                                                                    Next
                                                                                    ' With three items where only the second file is
                                                                                    ' missing, the flag is True after the loop, so
                                                                                    ' AttachmentsOkayToAdd becomes False and no email is
                                                                                    ' built.
                                                                                    If ThereIsAProblemWithOneofTheAttachments Then
                                                                                        AttachmentsOkayToAdd = False
                                                                                    Else
                                                                                        AttachmentsOkayToAdd = True
                                                                                    End If
                                                                                Else
                                                                                    ' An empty, non-Nothing attachment list ends up
                                                                                    ' here, so the method returns False without sending.
                                                                                    AttachmentsOkayToAdd = False
                                                                                End If
                                                                            Else
                                                                                AttachmentsOkayToAdd = True 'As there are no attachments to be sent
                                                                            End If
                                                                            If AttachmentsOkayToAdd Then
                                                                                ' Credentials are checked only after the attachments
                                                                                ' pass, so a bad username is reported the same way
                                                                                ' as every other failure: a plain False.
                                                                                If ReceivedUsername <> Nothing AndAlso ReceivedUsername <> "" Then
                                                                                    ' The username must contain no space, tab, carriage
                                                                                    ' return or line feed. The password is only checked
                                                                                    ' for being non-empty, so it may contain such
                                                                                    ' characters.
                                                                                    If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(ControlChars.Tab) = -1 And ReceivedUsername.IndexOf(ControlChars.CrLf) = -1 And ReceivedUsername.IndexOf(ControlChars.Cr) = -1 And ReceivedUsername.IndexOf(ControlChars.Lf) = -1 Then '(Make sure no spaces, tabs or line breaks have been entered in the username)
                                                                                        If ReceivedPassword <> Nothing AndAlso ReceivedPassword <> "" Then
                                                                                            ' This outer Try turns any exception raised while
                                                                                            ' building the message or adding its fields into a
                                                                                            ' False result, instead of letting it reach the
                                                                                            ' caller.
                                                                                            Try
                                                                                                MailMessage = New MailMessage
                                                                                                'Apply the received email information to the email:-
                                                                                                If ReceivedToDisplayName <> "" Then
                                                                                                    ' A non-empty display name produces the form Name
                                                                                                    ' <address>. Otherwise the bare address is used.
                                                                                                    MailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                Else
                                                                                                    MailMessage.To = ReceivedToEmailAddress
                                                                                                End If
                                                                                                If ReceivedFromDisplayName <> "" Then
                                                                                                    MailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                Else
                                                                                                    MailMessage.From = ReceivedFromEmailAddress
                                                                                                End If
                                                                                                ' The Reply-To header is only added when an address
                                                                                                ' was given. A Reply-To display name supplied
                                                                                                ' without an address is therefore ignored.
                                                                                                If ReceivedReplyToEmailAddress <> "" Then
                                                                                                    If ReceivedReplyToDisplayName <> "" Then
                                                                                                        MailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                    Else
                                                                                                        MailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                    End If
                                                                                                End If
                                                                                                If ReceivedMessageSubject <> "" Then MailMessage.Subject = ReceivedMessageSubject
                                                                                                ' The body is always sent as HTML, whatever the
                                                                                                ' caller passes.
                                                                                                MailMessage.BodyFormat = MailFormat.Html
                                                                                                ' This mapping mirrors the three values accepted
                                                                                                ' earlier. Because the value was checked already,
                                                                                                ' the final Else is only a fallback to Normal.
                                                                                                If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                    MailMessage.Priority = MailPriority.Low
                                                                                                ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                    MailMessage.Priority = MailPriority.Normal
                                                                                                ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                    MailMessage.Priority = MailPriority.High
                                                                                                Else
                                                                                                    MailMessage.Priority = MailPriority.Normal
                                                                                                End If
                                                                                                ' The body is wrapped with two CrLf pairs before and
                                                                                                ' after. For example, "Hello" is sent as CrLf CrLf
                                                                                                ' Hello CrLf CrLf. In an HTML body these line breaks
                                                                                                ' are plain whitespace.
                                                                                                MailMessage.Body = ControlChars.CrLf & ControlChars.CrLf & ReceivedMessageBodyString & ControlChars.CrLf & ControlChars.CrLf
                                                                                                ' These are the standard CDO configuration fields
                                                                                                ' read by System.Web.Mail when sending. A
                                                                                                ' smtpauthenticate value of 2 is the CDO setting for
                                                                                                ' NTLM, and the next two fields carry the
                                                                                                ' credentials used with it.
                                                                                                MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "2")
                                                                                                MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                MailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                'Add any attachments to the email:-
                                                                                                AttachmentsOkayToAdd = False
                                                                                                ' The validation is repeated because a file may
                                                                                                ' change between the first check and the attach
                                                                                                ' step. Here, a failing MailAttachment constructor
                                                                                                ' also counts as a problem with the attachment.
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                        Dim AttachmentCounter As Integer = 0
                                                                                                        Dim ThereIsAProblemWithOneofTheAttachments As Boolean = False
                                                                                                        ' As in the first pass, a single bad item fails the
                                                                                                        ' whole send. However, the items that did succeed
                                                                                                        ' stay attached to a message that is then discarded.
                                                                                                        For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            If ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> Nothing AndAlso ReceivedAttachmentsArrayList.Item(AttachmentCounter) <> "" Then
                                                                                                                If IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) Then
                                                                                                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter))) Then
                                                                                                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounter)) Then
                                                                                                                            'Add the file as an attachment:-
                                                                                                                            Try
                                                                                                                                ' Each MailAttachment is created from the path
                                                                                                                                ' exactly as given in the list. An exception here is
                                                                                                                                ' caught locally, so the loop goes on to check the
                                                                                                                                ' remaining items.
                                                                                                                                MailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList.Item(AttachmentCounter)))
                                                                                                                            Catch ex As Exception
                                                                                                                                ThereIsAProblemWithOneofTheAttachments = True
                                                                                                                            End Try
                                                                                                                        Else
                                                                                                                            ThereIsAProblemWithOneofTheAttachments = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ThereIsAProblemWithOneofTheAttachments = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ThereIsAProblemWithOneofTheAttachments = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ThereIsAProblemWithOneofTheAttachments = True
                                                                                                            End If
                                                                                                        Next
                                                                                                        If ThereIsAProblemWithOneofTheAttachments Then
                                                                                                            AttachmentsOkayToAdd = False
                                                                                                        Else
                                                                                                            AttachmentsOkayToAdd = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' The validation pass already rejected an empty
                                                                                                        ' list, so this branch matches that rule rather than
                                                                                                        ' adding a new one.
                                                                                                        AttachmentsOkayToAdd = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' No attachment list means nothing to attach, so
                                                                                                    ' sending goes ahead.
                                                                                                    AttachmentsOkayToAdd = True 'As there are no attachments to be sent
                                                                                                End If
                                                                                                If AttachmentsOkayToAdd Then
                                                                                                    ' The send has its own Try so that connection,
                                                                                                    ' authentication or server errors give False, while
                                                                                                    ' the outer Try covers errors from building the
                                                                                                    ' message.
                                                                                                    Try
                                                                                                        'Send the email:-
                                                                                                        SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                            SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                            SmtpMail.Send(MailMessage)
                                                                                                        End SyncLock
                                                                                                        ' This is the only assignment of True, and it is
                                                                                                        ' reached only after Send returns normally.
                                                                                                        IsEmailSent = True
                                                                                                    Catch ex As Exception
                                                                                                        IsEmailSent = False
                                                                                                    End Try
                                                                                                Else
                                                                                                    ' An attachment failed on the second pass, so the
                                                                                                    ' built message is dropped without being sent.
                                                                                                    IsEmailSent = False
                                                                                                End If
                                                                                            Catch ex As Exception
                                                                                                ' Any exception raised before the send step, such as
                                                                                                ' during header or field setup, ends here.
                                                                                                IsEmailSent = False
                                                                                            End Try
                                                                                        Else
                                                                                            ' The password was Nothing or empty.
                                                                                            IsEmailSent = False
                                                                                        End If
                                                                                    Else
                                                                                        ' The username contained a space, tab or line break.
                                                                                        IsEmailSent = False
                                                                                    End If
                                                                                Else
                                                                                    ' The username was Nothing or empty. In a VB string
                                                                                    ' comparison with <> Nothing, both Nothing and ""
                                                                                    ' fail the test.
                                                                                    IsEmailSent = False
                                                                                End If
                                                                            Else
                                                                                ' An attachment failed during the validation pass,
                                                                                ' so credentials are never examined and no message
                                                                                ' is created.
                                                                                IsEmailSent = False
                                                                            End If
                                                                        Else
                                                                            ' The SMTP server address was Nothing or empty.
                                                                            IsEmailSent = False
                                                                        End If
                                                                    Else
                                                                        ' Importance was not low, normal or high after
                                                                        ' trimming and lowercasing.
                                                                        IsEmailSent = False
                                                                    End If
                                                                Else
                                                                    ' Importance was Nothing or empty.
                                                                    IsEmailSent = False
                                                                End If
                                                            Else
                                                                ' The message body was Nothing or empty.
                                                                IsEmailSent = False
                                                            End If
                                                        Else
                                                            ' The subject was Nothing. Only here does an empty
                                                            ' subject differ from a missing one.
                                                            IsEmailSent = False
                                                        End If
                                                    Else
                                                        ' The Reply-To display name was neither empty nor
                                                        ' accepted by IsForenameSurnameValid.
                                                        IsEmailSent = False
                                                    End If
                                                Else
                                                    ' The Reply-To display name was Nothing. Callers who
                                                    ' want no name must pass an empty string.
                                                    IsEmailSent = False
                                                End If
                                            Else
                                                ' The Reply-To address was neither empty nor
                                                ' accepted by IsEmailAddressValid.
                                                IsEmailSent = False
                                            End If
                                        Else
                                            ' The Reply-To address was Nothing.
                                            IsEmailSent = False
                                        End If
                                    Else
                                        ' The From display name was neither empty nor accepted by
                                        ' IsForenameSurnameValid.
                                        IsEmailSent = False
                                    End If
                                Else
                                    ' The From display name was Nothing.
                                    IsEmailSent = False
                                End If
                            Else
                                ' The From address was rejected by IsEmailAddressValid.
                                IsEmailSent = False
                            End If
                        Else
                            ' The From address was Nothing or empty.
                            IsEmailSent = False
                        End If
                    Else
                        ' The To display name was neither empty nor accepted by
                        ' IsForenameSurnameValid.
                        IsEmailSent = False
                    End If
                Else
                    ' The To display name was Nothing.
                    IsEmailSent = False
                End If
            Else
                ' The To address was rejected by IsEmailAddressValid.
                IsEmailSent = False
            End If
        Else
            ' The To address was Nothing or empty. This is the first check made, so nothing else
            ' is looked at.
            IsEmailSent = False
        End If

        ' The caller cannot tell which check or step failed. False covers every rejection and
        ' every caught exception alike.
        Return IsEmailSent
    End Function

End Class
