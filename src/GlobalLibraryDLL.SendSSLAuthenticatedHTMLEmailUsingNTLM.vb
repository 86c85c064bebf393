' Sends one HTML email through the System.Web.Mail SmtpMail class after checking every argument,
' and returns True only when the send call finishes without an exception. Control runs down one
' long If/ElseIf chain over recipient, sender, reply-to, subject, body and importance, then checks
' the SMTP server, the attachment paths and the credentials. The first failing test leaves the
' result False and nothing is sent. Attachment paths are checked twice: once before any message is
' built, and again while each file is attached. CDO configuration fields on the message carry the
' authentication mode, credentials, SSL flag and port, and the send is serialized on the SmtpMail
' type because its server setting is shared.
Imports System.DirectoryServices
Imports System.ServiceProcess
Imports System.Security
Imports System.Web.Mail
Imports Microsoft.Win32

Partial Public Class GlobalLibraryDLL
    '****Send "SSL" Security Authentication Based SMTP Emails To Specified SMTP Server

    '*****SMTP
    Public Shared Function SendSSLAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean
        ' The result starts False and is set True in one place only, after SmtpMail.Send returns,
        ' so every rejected input and every caught exception leaves it False.
        Dim IsEmailSent As Boolean
        IsEmailSent = False
        ' In Visual Basic, comparing a String to Nothing with = is true for both a null and an
        ' empty string, so this branch already rejects both; the same holds for the other =
        ' Nothing tests on strings below.
        If ReceivedToEmailAddress = Nothing Then
            IsEmailSent = False
        ElseIf ReceivedToEmailAddress = "" Then
            IsEmailSent = False
        ElseIf IsEmailAddressValid(ReceivedToEmailAddress) = False Then
            IsEmailSent = False
        ElseIf ReceivedToDisplayName Is Nothing = True Then
            ' Is Nothing tests the reference only, so an empty display name gets past this check
            ' and is later treated as having no display name when the header is built.
            IsEmailSent = False
        ElseIf IsForenameSurnameValid(ReceivedToDisplayName) = False And ReceivedToDisplayName <> "" Then
            'IF DISPLAY NAME NOT VALID (Not valid as ""=valid format) THEN
            IsEmailSent = False
        ElseIf ReceivedFromEmailAddress = Nothing Then
            IsEmailSent = False
        ElseIf ReceivedFromEmailAddress = "" Then
            IsEmailSent = False
        ElseIf IsEmailAddressValid(ReceivedFromEmailAddress) = False Then
            IsEmailSent = False
        ElseIf ReceivedFromDisplayName Is Nothing = True Then
            IsEmailSent = False
        ElseIf IsForenameSurnameValid(ReceivedFromDisplayName) = False And ReceivedFromDisplayName <> "" Then
            'IF DISPLAY NAME NOT VALID (Not valid as ""=valid format) THEN
            IsEmailSent = False
        ElseIf ReceivedReplyToEmailAddress Is Nothing = True Then
            ' The reply-to address must not be null but may be empty; an empty one skips the
            ' format check below and later means no Reply-To header is added.
            IsEmailSent = False
        ElseIf IsEmailAddressValid(ReceivedReplyToEmailAddress) = False And ReceivedReplyToEmailAddress <> "" Then
            ' Reached only when the reply-to address is non-empty and fails IsEmailAddressValid;
            ' VB's And does not short-circuit, so the validator is still called on an empty
            ' address and its result is ignored there.
            IsEmailSent = False
        ElseIf ReceivedReplyToDisplayName Is Nothing = True Then
            IsEmailSent = False
        ElseIf IsForenameSurnameValid(ReceivedReplyToDisplayName) = False And ReceivedReplyToDisplayName <> "" Then
            'IF DISPLAY NAME NOT VALID (Not valid as ""=valid format) THEN
            IsEmailSent = False
        ElseIf ReceivedMessageSubject Is Nothing = True Then
            ' The subject may be empty but not null; an empty subject leaves MessageEmail.Subject
            ' unassigned further down.
            IsEmailSent = False
        ElseIf ReceivedMessageBodyString = Nothing Then
            ' The body, unlike the subject, must be both non-null and non-empty.
            IsEmailSent = False
        ElseIf ReceivedMessageBodyString = "" Then
            IsEmailSent = False
        ElseIf ReceivedImportance = Nothing Then
            IsEmailSent = False
        ElseIf ReceivedImportance = "" Then
            IsEmailSent = False
        ElseIf ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
            ' Reached only when importance, trimmed and lowercased, is low, normal or high, so a
            ' value such as " HIGH " is accepted; any other word falls to the final Else and
            ' returns False.
            If ReceivedSMTPServerAddress = Nothing Then
                IsEmailSent = False
            ElseIf ReceivedSMTPServerAddress = "" Then
                IsEmailSent = False
            Else

                'If the Received Email is DEFINITELY correct in its details then let's send it!

                '******Let's check if the "Received Email's Attachments" have enough information

                'In simple terms if any of the attachments in the Arraylist do not have the correct information
                'Then set "IsEnteredAttachmentsInformationCorrect" to FALSE
                'If attachments information IS correct OR NO attachments were attempted: THEN set "IsEnteredAttachmentsInformationCorrect" to TRUE

                Dim IsEnteredAttachmentsInformationCorrect As Boolean
                IsEnteredAttachmentsInformationCorrect = False
                If ReceivedAttachmentsArrayList Is Nothing = True Then
                    IsEnteredAttachmentsInformationCorrect = True
                Else
                    ' A non-null list with zero entries is not treated like Nothing: it goes to
                    ' the Else below and makes the whole call return False.
                    If ReceivedAttachmentsArrayList.Count > 0 Then
                        Dim AttachmentsLoopVariable As Integer
                        AttachmentsLoopVariable = 0
                        Dim AtLeastOneAttachmentInArrayListHadIncorrectInformation As Boolean
                        AtLeastOneAttachmentInArrayListHadIncorrectInformation = False
                        ' Every entry is visited, and the flag is only ever set True, so one bad
                        ' entry anywhere is enough to reject the whole list.
                        For AttachmentsLoopVariable = 0 To ReceivedAttachmentsArrayList.Count - 1
                            If ReceivedAttachmentsArrayList(AttachmentsLoopVariable) = Nothing Then
                                AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                            ElseIf ReceivedAttachmentsArrayList(AttachmentsLoopVariable) = "" Then
                                AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                            Else
                                If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentsLoopVariable)) = True Then
                                    ' A path passes only when IsFilePathValid accepts it,
                                    ' IsFilenameValid accepts the last segment returned by
                                    ' GetEndFilenameFromCompleteFilePath, and
                                    ' DoesFileExistAtFullServerFilePath returns True; failing any
                                    ' of the three marks the list bad.
                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentsLoopVariable))) = True Then
                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentsLoopVariable)) = True Then
                                            'NOW THIS ATTACHMENT INFO IS CORRECT
                                        Else
                                            'IF NOT DOESFILEEXISTATFULLFILEPATH = TRUE THEN
                                            AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                        End If
                                    Else
                                        'IF FILENAME INVALID, SET FAULT
                                        AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                    End If
                                Else
                                    ' The path format itself was rejected by IsFilePathValid.
                                    AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                End If
                            End If
                        Next

                        If AtLeastOneAttachmentInArrayListHadIncorrectInformation = True Then
                            IsEnteredAttachmentsInformationCorrect = False
                        Else
                            IsEnteredAttachmentsInformationCorrect = True
                        End If

                    Else
                        IsEnteredAttachmentsInformationCorrect = False
                    End If
                End If

                ' Credentials are checked only after the attachment list passes; a failure at
                ' either stage returns False without building any message.
                If IsEnteredAttachmentsInformationCorrect = True Then

                    If ReceivedUsername = Nothing Then
                        IsEmailSent = False
                    ElseIf ReceivedUsername = "" Then
                        IsEmailSent = False
                    ElseIf ReceivedUsername.IndexOf(" ") <> -1 Or ReceivedUsername.IndexOf(vbTab) <> -1 Or ReceivedUsername.IndexOf(vbCrLf) <> -1 Or ReceivedUsername.IndexOf(vbCr) <> -1 Or ReceivedUsername.IndexOf(vbLf) <> -1 Then
                        ' Reached when the username contains a space, tab, carriage return or line
                        ' feed; each IndexOf is evaluated because Or does not short-circuit.
                        IsEmailSent = False
                    Else

                        ' The password only has to be non-null and non-empty; its content is
                        ' passed unchanged into the sendpassword field.
                        If ReceivedPassword = Nothing Then
                            IsEmailSent = False
                        ElseIf ReceivedPassword = "" Then
                            IsEmailSent = False
                        Else

                            'Let's send the SSL Authenticated Based Email now!

                            '*****New SMTP Email Function which allows authentication and SSL Sending
                            Try

                                ' This outer Try turns any exception while building the message or
                                ' adding the CDO fields into a False result instead of letting it
                                ' reach the caller.
                                Dim MessageEmail As MailMessage
                                MessageEmail = New MailMessage

                                ' A non-empty display name is combined as name then address in
                                ' angle brackets, so display name N and address A give "N <A>"; an
                                ' empty display name sends the bare address.
                                If ReceivedToDisplayName <> "" Then
                                    MessageEmail.To = ReceivedToDisplayName & " <" + ReceivedToEmailAddress & ">"
                                Else
                                    MessageEmail.To = ReceivedToEmailAddress
                                End If

                                If ReceivedFromDisplayName <> "" Then
                                    MessageEmail.From = ReceivedFromDisplayName & " <" + ReceivedFromEmailAddress & ">"
                                Else
                                    MessageEmail.From = ReceivedFromEmailAddress
                                End If

                                ' An empty reply-to address adds no Reply-To header at all, and
                                ' its display name is then ignored even if one was given.
                                If ReceivedReplyToEmailAddress <> "" Then
                                    If ReceivedReplyToDisplayName <> "" Then
                                        MessageEmail.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" + ReceivedReplyToEmailAddress & ">")
                                    Else
                                        MessageEmail.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                    End If
                                End If

                                If ReceivedMessageSubject <> "" Then
                                    MessageEmail.Subject = ReceivedMessageSubject
                                End If

                                ' Because the body is HTML, the CRLF pairs padded around it below
                                ' are only whitespace in the markup, not visible blank lines.
                                MessageEmail.BodyFormat = MailFormat.Html

                                '*****IMPORTANCE VARIABLE
                                If ReceivedImportance.Trim.ToLower = "low" Then
                                    MessageEmail.Priority = MailPriority.Low
                                ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                    MessageEmail.Priority = MailPriority.Normal

                                ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                    MessageEmail.Priority = MailPriority.High
                                Else

                                    MessageEmail.Priority = MailPriority.Normal
                                End If

                                'Body format should be html anyway
                                MessageEmail.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                '*****AUTHENTICATION AND "SSL CRYPTO TRANSMISSION" VARIABLES
                                MessageEmail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "2")
                                ' These CDO configuration fields carry the credentials. An
                                ' smtpauthenticate value of 2 selects NTLM, smtpusessl true turns SSL
                                ' on, and the port is always 443 whatever server is given.
                                MessageEmail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                MessageEmail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)
                                MessageEmail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")
                                MessageEmail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", "443")

                                ' The attachment list is walked a second time here. Each entry is
                                ' checked again and, if it still passes, attached to MessageEmail;
                                ' the first pass only decided whether to go this far.
                                Dim IsGoodToProceedWithSendingAttachments As Boolean
                                IsGoodToProceedWithSendingAttachments = False
                                If ReceivedAttachmentsArrayList Is Nothing = True Then
                                    'No attachments were attempted
                                    IsGoodToProceedWithSendingAttachments = True
                                Else
                                    ' As in the first pass, a non-null but empty list leads to
                                    ' False.
                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                        Dim AttachmentsLoopVariable As Integer
                                        AttachmentsLoopVariable = 0
                                        Dim AtLeastOneAttachmentInArrayListHadIncorrectInformation As Boolean
                                        AtLeastOneAttachmentInArrayListHadIncorrectInformation = False
                                        For AttachmentsLoopVariable = 0 To ReceivedAttachmentsArrayList.Count - 1
                                            If ReceivedAttachmentsArrayList(AttachmentsLoopVariable) = Nothing Then
                                                AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                            ElseIf ReceivedAttachmentsArrayList(AttachmentsLoopVariable) = "" Then
                                                AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                            Else
                                                If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentsLoopVariable)) = True Then
                                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentsLoopVariable))) = True Then
                                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentsLoopVariable)) = True Then
                                                            'NOW THIS ATTACHMENT INFO IS CORRECT

                                                            'NOW ADD THE ATTACHMENT TO THE MAIL MESSAGE
                                                            Try
                                                                ' A MailAttachment is built from the full path. If
                                                                ' construction or Add throws, the entry is marked
                                                                ' bad instead of aborting, so the loop still visits
                                                                ' the rest, but the message is never sent.
                                                                MessageEmail.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList(AttachmentsLoopVariable)))
                                                            Catch ex As Exception
                                                                AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                                            End Try
                                                        Else
                                                            'IF NOT DOESFILEEXISTATFULLFILEPATH = TRUE THEN
                                                            AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                                        End If
                                                    Else
                                                        'IF FILENAME INVALID, SET FAULT
                                                        AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                                    End If
                                                Else
                                                    'IF NOT VALID FILEPATH
                                                    AtLeastOneAttachmentInArrayListHadIncorrectInformation = True
                                                End If
                                            End If
                                        Next

                                        If AtLeastOneAttachmentInArrayListHadIncorrectInformation = True Then
                                            IsGoodToProceedWithSendingAttachments = False
                                        Else
                                            IsGoodToProceedWithSendingAttachments = True
                                        End If
                                    Else
                                        IsGoodToProceedWithSendingAttachments = False
                                    End If
                                End If

                                ' The send happens only if every entry was attached; a partly
                                ' attached message is dropped and False is returned.
                                If IsGoodToProceedWithSendingAttachments = True Then

                                    'Send the email
                                    Try
                                        ' SmtpMail.SmtpServer is a Shared property, so two callers
                                        ' could otherwise swap servers between setting it and
                                        ' calling Send; locking on the SmtpMail type keeps the
                                        ' pair together for every caller that locks the same
                                        ' object.
                                        SyncLock GetType(System.Web.Mail.SmtpMail)
                                            SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                            SmtpMail.Send(MessageEmail)
                                        End SyncLock
                                        ' True means Send returned without throwing; it does not
                                        ' confirm delivery.
                                        IsEmailSent = True
                                    Catch ex As Exception
                                        ' Any exception from Send is swallowed, and the caller
                                        ' gets False with no detail about the cause.
                                        IsEmailSent = False
                                    End Try

                                Else
                                    IsEmailSent = False
                                End If

                            Catch ex As Exception
                                'EMAIL NOT SENT
                                IsEmailSent = False
                            End Try

                        End If
                    End If
                Else
                    ' The attachment list failed the first pass, so the credentials are never
                    ' examined.
                    IsEmailSent = False
                End If
            End If
        Else
            ' This is the final Else of the importance test: a non-empty importance other than
            ' low, normal or high ends here.
            IsEmailSent = False
        End If
        ' This is the function's only exit point, so every path above reports its outcome through
        ' IsEmailSent.
        Return IsEmailSent
    End Function


    '*****SMTP


End Class
