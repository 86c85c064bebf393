Imports System.Collections.ArrayList
Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess
Imports System.DirectoryServices

Partial Module CommandLineSMTP

#Region "Send plain text email using authenticated NTLM"
    ''' <summary>
    ''' Validates every input, then builds and sends a plain-text message with NTLM SMTP
    ''' authentication. It returns True only after SmtpMail.Send completes without throwing.
    ''' </summary>
    Private Function CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As System.Collections.ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        ' False is set first so that every Exit Function in the checks below returns False.
        CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False

        '*********************************************************************************
        'Check variables

        'Check ReceivedToEmailAddress
        If ReceivedToEmailAddress = Nothing Then
            Exit Function
        End If

        If ReceivedToEmailAddress = "" Then
            Exit Function
        End If

        If IsEmailAddressValid(ReceivedToEmailAddress) = False Then
            Exit Function
        End If

        'Check ReceivedToDisplayName
        If ReceivedToDisplayName Is Nothing Then
            Exit Function
        End If

        ' And does not short-circuit, so IsForenameSurnameValid runs even on "", but a blank name
        ' is accepted whatever it returns.
        If IsForenameSurnameValid(ReceivedToDisplayName) = False And ReceivedToDisplayName <> "" Then
            Exit Function
        End If

        'Check ReceivedFromEmailAddress
        If ReceivedFromEmailAddress = Nothing Then
            Exit Function
        End If

        If ReceivedFromEmailAddress = "" Then
            Exit Function
        End If

        If IsEmailAddressValid(ReceivedFromEmailAddress) = False Then
            Exit Function
        End If

        'Check ReceivedFromDisplayName
        If ReceivedFromDisplayName Is Nothing Then
            Exit Function
        End If

        If IsForenameSurnameValid(ReceivedFromDisplayName) = False And ReceivedFromDisplayName <> "" Then
            Exit Function
        End If

        'Check ReceivedReplyToEmailAddress
        If ReceivedReplyToEmailAddress Is Nothing Then
            Exit Function
        End If

        ' A blank reply-to address is allowed and means no Reply-To header is added; only a
        ' non-blank address must pass IsEmailAddressValid.
        If IsEmailAddressValid(ReceivedReplyToEmailAddress) = False And ReceivedReplyToEmailAddress <> "" Then
            Exit Function
        End If

        'Check ReceivedReplyToDisplayName
        If ReceivedReplyToDisplayName Is Nothing Then
            Exit Function
        End If

        If IsForenameSurnameValid(ReceivedReplyToDisplayName) = False And ReceivedReplyToDisplayName <> "" Then
            Exit Function
        End If

        'Check ReceivedMessageSubject
        If ReceivedMessageSubject Is Nothing Then
            Exit Function
        End If

        'Check ReceivedMessageBodyString
        If ReceivedMessageBodyString = Nothing Then
            Exit Function
        End If

        If ReceivedMessageBodyString = "" Then
            Exit Function
        End If

        'Check ReceivedImportance
        If ReceivedImportance = Nothing Then
            Exit Function
        End If

        If ReceivedImportance = "" Then
            Exit Function
        End If

        ' The importance check ignores case and surrounding spaces, so " High " is accepted. Only
        ' low, normal and high get past this point.
        If ReceivedImportance.Trim.ToLower <> "low" And ReceivedImportance.Trim.ToLower <> "normal" And ReceivedImportance.Trim.ToLower <> "high" Then
            Exit Function
        End If

        'Check ReceivedSMTPServerAddress
        If ReceivedSMTPServerAddress = Nothing Then
            Exit Function
        End If

        If ReceivedSMTPServerAddress = "" Then
            Exit Function
        End If

        'Check attachment arraylist entries
        Dim AllAttachmentsValid As Boolean
        AllAttachmentsValid = False
        If ReceivedAttachmentsArrayList Is Nothing = False Then
            If ReceivedAttachmentsArrayList.Count > 0 Then
                Dim Counter As Integer
                Counter = 0

                'Check all files in ArrayList exist
                Dim AnyInvalidAttachmentFiles As Boolean
                AnyInvalidAttachmentFiles = False
                For Counter = 0 To ReceivedAttachmentsArrayList.Count - 1
                    'Check that arraylist item is not nothing and not "" - if this is the case, then don't bother checking that file exists or not
                    'Only act if an arraylist item actually has a value
                    If ReceivedAttachmentsArrayList(Counter) <> Nothing Then
                        If ReceivedAttachmentsArrayList(Counter) <> "" Then
                            If IsFilePathValid(ReceivedAttachmentsArrayList(Counter)) = True Then
                                If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(Counter))) = True Then
                                    If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(Counter)) = False Then
                                        'File path does not exist so invalid entry
                                        'Make a note that at least one file was invalid
                                        AnyInvalidAttachmentFiles = True
                                    End If
                                Else
                                    'File name is invalid so make a note that at least one file was invalid
                                    AnyInvalidAttachmentFiles = True
                                End If
                            Else
                                'File path is invalid so make a note that at least one file was invalid
                                AnyInvalidAttachmentFiles = True
                            End If
                        Else
                            'Arraylist item is "" (i.e. blank) so make a note that at least one file was invalid
                            AnyInvalidAttachmentFiles = True
                        End If
                    Else
                        'Arraylist item is nothing so make a note that at least one file was invalid
                        AnyInvalidAttachmentFiles = True
                    End If
                Next Counter

                'If any invalid attachment files found then the ArrayList contents is invalid
                If AnyInvalidAttachmentFiles = True Then
                    AllAttachmentsValid = False
                Else
                    AllAttachmentsValid = True
                End If
            Else
                AllAttachmentsValid = False
            End If
        Else
            'Arraylist is nothing so valid
            AllAttachmentsValid = True
        End If

        ' True here means the attachments passed. A null list passes, but a non-null empty list
        ' fails. One null, blank, badly named or missing entry rejects the whole send.
        If AllAttachmentsValid = False Then
            Exit Function
        End If

        'Check ReceivedUsername
        If ReceivedUsername = Nothing Then
            Exit Function
        End If

        If ReceivedUsername = "" Then
            Exit Function
        End If

        'Don't allow usernames with spaces (including LF/CR characters, tabs etc)
        If ReceivedUsername.IndexOf(" ") <> -1 Or ReceivedUsername.IndexOf(vbTab) <> -1 Or ReceivedUsername.IndexOf(vbNewLine) <> -1 Or ReceivedUsername.IndexOf(vbCr) <> -1 Or ReceivedUsername.IndexOf(vbLf) <> -1 Then
            Exit Function
        End If

        'Check ReceivedPassword
        If ReceivedPassword = Nothing Then
            Exit Function
        End If

        If ReceivedPassword = "" Then
            Exit Function
        End If

        '*********************************************************************************


        Try
            '*********************************************************************************
            'Send email message

            Dim NewMailMessage As New System.Web.Mail.MailMessage
            ' When a display name is given, the address is written as "Name <address>". With a
            ' blank name, the bare address is used.
            If ReceivedToDisplayName <> "" Then
                NewMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
            Else
                NewMailMessage.To = ReceivedToEmailAddress
            End If
            If ReceivedFromDisplayName <> "" Then
                NewMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
            Else
                NewMailMessage.From = ReceivedFromEmailAddress
            End If
            If ReceivedReplyToEmailAddress <> "" Then
                If ReceivedReplyToDisplayName <> "" Then
                    NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                Else
                    NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                End If
            End If

            NewMailMessage.Headers.Add("X-Mailer", "Command Line SMTP - www.mailsender.example")

            ' A blank subject is allowed and leaves Subject unset.
            If ReceivedMessageSubject <> "" Then
                NewMailMessage.Subject = ReceivedMessageSubject
            End If
            NewMailMessage.BodyFormat = Web.Mail.MailFormat.Text
            If ReceivedImportance.Trim.ToLower = "low" Then
                NewMailMessage.Priority = Web.Mail.MailPriority.Low
            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                NewMailMessage.Priority = Web.Mail.MailPriority.Normal
            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                NewMailMessage.Priority = Web.Mail.MailPriority.High
            Else
                ' Unreachable after the importance check above, which admits only the three
                ' handled values.
                NewMailMessage.Priority = Web.Mail.MailPriority.Normal
            End If

            'Two blank lines are added before and after the message body
            NewMailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

            ' These CDO configuration fields are read by SmtpMail.Send. An smtpauthenticate value
            ' of 2 selects NTLM, and 1 would select basic authentication, which is what
            ' sendusername and sendpassword serve.
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "2")
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

            ' Each attachment is checked again before it is added. If the MailAttachment
            ' constructor throws, the entry counts as invalid. Any invalid entry means the message
            ' is not sent, and the function returns False without setting
            ' GlobalServerResponseString.
            Dim AllAttachmentsOKAY As Boolean
            AllAttachmentsOKAY = False
            If ReceivedAttachmentsArrayList Is Nothing = False Then
                If ReceivedAttachmentsArrayList.Count > 0 Then
                    Dim Counter As Integer
                    Counter = 0

                    'Check all files in ArrayList exist
                    Dim AnyInvalidFiles As Boolean
                    AnyInvalidFiles = False
                    For Counter = 0 To ReceivedAttachmentsArrayList.Count - 1
                        'Check that arraylist item is not nothing and not "" - if this is the case, then don't bother checking that file exists or not
                        'Only act if an arraylist item actually has a value
                        If ReceivedAttachmentsArrayList(Counter) <> Nothing Then
                            If ReceivedAttachmentsArrayList(Counter) <> "" Then
                                If IsFilePathValid(ReceivedAttachmentsArrayList(Counter)) = True Then
                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(Counter))) = True Then
                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(Counter)) = True Then
                                            'File path exists
                                            Try
                                                NewMailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList(Counter)))
                                            Catch ExceptionError As Exception
                                                AnyInvalidFiles = True
                                            End Try
                                        Else
                                            'File path does not exist so invalid entry
                                            AnyInvalidFiles = True
                                        End If
                                    Else
                                        'File name is invalid so make a note that at least one file was invalid
                                        AnyInvalidFiles = True
                                    End If
                                Else
                                    'File path is invalid so make a note that at least one file was invalid
                                    AnyInvalidFiles = True
                                End If
                            Else
                                'Arraylist item is "" (i.e. blank) so make a note that at least one file was invalid
                                AnyInvalidFiles = True
                            End If
                        Else
                            'Arraylist item is nothing so make a note that at least one file was invalid
                            AnyInvalidFiles = True
                        End If
                    Next Counter

                    'If one of the files is invalid do not send the email
                    If AnyInvalidFiles = True Then
                        AllAttachmentsOKAY = False
                    Else
                        AllAttachmentsOKAY = True
                    End If
                Else
                    AllAttachmentsOKAY = False
                End If
            Else
                AllAttachmentsOKAY = True
            End If

            If AllAttachmentsOKAY = True Then
                Try
                    'Add port number if one of the supported alternative ports is used
                    If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                        NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                    End If

                    'Send message using SMTP settings
                    Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                    Web.Mail.SmtpMail.Send(NewMailMessage)

                    CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = True
                Catch Ex As Exception
                    ' Ex.Message = Nothing also matches "", so both branches below produce the
                    ' same no-response text.
                    If Ex.Message.ToString <> Nothing Then
                        If Ex.Message.ToString <> "" Then
                            ' GlobalServerResponseString is written only here, when Send throws.
                            ' Every other False return leaves whatever value it held before.
                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & Ex.Message.ToString & vbCrLf
                        Else
                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                        End If
                    Else
                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                    End If
                    CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                End Try
            Else
                CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
            End If
        Catch ExceptionError As Exception
            CLSMTPSendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
        End Try

    End Function
#End Region

End Module
