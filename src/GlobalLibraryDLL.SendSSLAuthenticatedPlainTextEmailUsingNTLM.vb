' Validates every part of an outgoing email and then sends it as plain text through
' System.Web.Mail, with authentication, SSL and port 443 set through CDO configuration fields. A
' single shared function does the work. It first checks addresses, display names, subject, body,
' importance, server, attachment paths and credentials, and stops at the first failure. It then
' builds the MailMessage, adds the attachments after checking them a second time, and sends under
' a lock on the shared SmtpMail settings. The function returns True only when the send call
' completes without an exception.
Imports Microsoft.VisualBasic
Imports System                                                      'Base class library
Imports System.Collections                                          'Base Class Library
Imports System.ComponentModel                                       'Base Class Library
Imports System.Data                                                 'ADO.Net
Imports System.Data.SqlClient
Imports System.Diagnostics                                          'Base Class Library      '
Imports System.DirectoryServices                                    'Base Class Library
Imports System.DirectoryServices.AccountManagement                  'System.DirectoryServices.AccountManagement.dll
Imports System.Globalization                                        'Base Class Library
Imports System.IO                                                   'Base Class Library
Imports System.IO.StringReader                                      'Base Class Library
Imports System.Net                                                  'Base Class Library
Imports System.Net.Mail                                             'Base Class Library
Imports System.Reflection                                           'Base Class Library
Imports System.Runtime.Serialization.Formatters.Binary             'Base Class Library
Imports System.Resources                                            'Base Class Library
Imports System.Security                                             'Base Class Library
Imports System.Security.AccessControl                               'Base Class Library
Imports System.Security.Cryptography                                'Base Class Library
Imports System.Security.Cryptography.X509Certificates               'Base Class Library
Imports System.ServiceProcess                                       'System.ServiceProcess.dll
Imports System.Text                                                 'Base Class Library
Imports System.Text.RegularExpressions                              'Base Class Library
Imports System.Threading                                            'Base Class Library
Imports System.Web.Mail                                             'Base Class Library
Imports System.Windows.Forms                                        'Base Class Library
Imports System.Xml                                                  'Base Class Library
Imports System.Xml.XPath                                            'Base Class Library
Partial Public Class GlobalLibraryDLL


    ''' <summary>
    ''' Returns False for every rejected input and every failure, and True only after a successful
    ''' send. The result is set to False before any check runs, so each bare Exit Function below
    ''' returns False. Callers get no detail on which check failed, since every exception is caught
    ''' and turned into False.
    ''' </summary>
    Public Shared Function SendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        'Check received variables
        SendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
        ' The To address, From address, body, importance, server, username and password are
        ' required and must be non-empty. The display names, reply-to fields and subject may be
        ' empty but must not be Nothing.
        If ReceivedToEmailAddress = Nothing Then
            Exit Function
        End If
        If ReceivedToEmailAddress = "" Then
            Exit Function
        End If
        If IsEmailAddressValid(ReceivedToEmailAddress) = False Then
            Exit Function
        End If
        ' Uses Is Nothing rather than = Nothing, so an empty display name passes here while a null
        ' one is rejected. Together with the next check, an empty name is allowed and a non-empty
        ' name must pass IsForenameSurnameValid.
        If ReceivedToDisplayName Is Nothing Then
            Exit Function
        End If
        ' VB's And does not short-circuit, so IsForenameSurnameValid is called even when the name
        ' is empty. Only its result for non-empty names affects the outcome.
        If IsForenameSurnameValid(ReceivedToDisplayName) = False And ReceivedToDisplayName <> "" Then
            Exit Function
        End If
        If ReceivedFromEmailAddress = Nothing Then
            Exit Function
        End If
        If ReceivedFromEmailAddress = "" Then
            Exit Function
        End If
        If IsEmailAddressValid(ReceivedFromEmailAddress) = False Then
            Exit Function
        End If
        If ReceivedFromDisplayName Is Nothing Then
            Exit Function
        End If
        If IsForenameSurnameValid(ReceivedFromDisplayName) = False And ReceivedFromDisplayName <> "" Then
            Exit Function
        End If
        ' The reply-to address is optional. Empty skips the Reply-To header later, while Nothing
        ' is rejected outright.
        If ReceivedReplyToEmailAddress Is Nothing Then
            Exit Function
        End If
        ' A non-empty reply-to address must pass the same IsEmailAddressValid check as the To and
        ' From addresses.
        If IsEmailAddressValid(ReceivedReplyToEmailAddress) = False And ReceivedReplyToEmailAddress <> "" Then
            Exit Function
        End If
        If ReceivedReplyToDisplayName Is Nothing Then
            Exit Function
        End If
        If IsForenameSurnameValid(ReceivedReplyToDisplayName) = False And ReceivedReplyToDisplayName <> "" Then
            Exit Function
        End If
        If ReceivedMessageSubject Is Nothing Then
            Exit Function
        End If
        If ReceivedMessageBodyString = Nothing Then
            Exit Function
        End If
        If ReceivedMessageBodyString = "" Then
            Exit Function
        End If
        If ReceivedImportance = Nothing Then
            Exit Function
        End If
        If ReceivedImportance = "" Then
            Exit Function
        End If
        ' Importance is compared after Trim and ToLower, so " High " or "LOW" are accepted. Any
        ' other word, such as "urgent", returns False.
        If ReceivedImportance.Trim.ToLower <> "low" And ReceivedImportance.Trim.ToLower <> "normal" And ReceivedImportance.Trim.ToLower <> "high" Then
            Exit Function
        End If
        If ReceivedSMTPServerAddress = Nothing Then
            Exit Function
        End If
        If ReceivedSMTPServerAddress = "" Then
            Exit Function
        End If
        ' Stays False unless the attachment argument is either Nothing, meaning no attachments, or
        ' a list in which every entry passes all checks.
        Dim NoInvalidAttachmentFilesBoolean As Boolean = False
        If ReceivedAttachmentsArrayList Is Nothing Then
            NoInvalidAttachmentFilesBoolean = True
        Else
            If ReceivedAttachmentsArrayList.Count > 0 Then
                Dim AttachmentCounterInteger As Integer = 0
                Dim InvalidFilePathBoolean As Boolean = False
                ' Each entry must be non-empty, pass IsFilePathValid, end in a name accepted by
                ' IsFilenameValid, and exist according to DoesFileExistAtFullServerFilePath. The
                ' loop does not stop early. With three paths where only the second file is
                ' missing, InvalidFilePathBoolean becomes True on the second pass and stays True,
                ' so the function returns False.
                For AttachmentCounterInteger = 0 To ReceivedAttachmentsArrayList.Count - 1 Step 1
                    If ReceivedAttachmentsArrayList.Item(AttachmentCounterInteger) <> Nothing Then
                        If ReceivedAttachmentsArrayList.Item(AttachmentCounterInteger) <> "" Then
                            If IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentCounterInteger)) = True Then
                                If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounterInteger))) = True Then
                                    If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentCounterInteger)) = False Then
                                        InvalidFilePathBoolean = True
                                    Else
                                        'Do nothing, there is no error
                                    End If
                                Else
                                    InvalidFilePathBoolean = True
                                End If
                            Else
                                InvalidFilePathBoolean = True
                            End If
                        Else
                            InvalidFilePathBoolean = True
                        End If
                    Else
                        InvalidFilePathBoolean = True
                    End If
                Next AttachmentCounterInteger
                ' One bad entry anywhere in the list rejects the whole call, so no email is sent
                ' with a partial attachment set.
                If InvalidFilePathBoolean = True Then
                    NoInvalidAttachmentFilesBoolean = False
                Else
                    NoInvalidAttachmentFilesBoolean = True
                End If
            Else
                NoInvalidAttachmentFilesBoolean = False
            End If
        End If
        If NoInvalidAttachmentFilesBoolean = False Then
            Exit Function
        End If
        If ReceivedUsername = Nothing Then
            Exit Function
        End If
        If ReceivedUsername = "" Then
            Exit Function
        End If
        ' The username is rejected if it contains a space, tab, carriage return or line feed
        ' anywhere. Other characters are not checked here.
        If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then
            'Do nothing, the username is valid
        Else
            Exit Function
        End If
        ' The password only has to be non-empty. Its content is passed unchanged into the
        ' sendpassword field.
        If ReceivedPassword = Nothing Then
            Exit Function
        End If
        If ReceivedPassword = "" Then
            Exit Function
        End If

        'Send the email
        Try

            'Define a new message
            Dim NewMailMessage As New System.Web.Mail.MailMessage

            'Populate the message fields

            'Populate the To fields
            If ReceivedToDisplayName <> "" Then
                ' When a display name is given, the header takes the form Name <address>.
                ' Otherwise the bare address is used.
                NewMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
            Else
                NewMailMessage.To = ReceivedToEmailAddress
            End If

            'Populate the From fields
            If ReceivedFromDisplayName <> "" Then
                NewMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
            Else
                NewMailMessage.From = ReceivedFromEmailAddress
            End If

            'Populate the ReplyTo fields
            If ReceivedReplyToEmailAddress <> "" Then
                If ReceivedReplyToDisplayName <> "" Then
                    ' The reply-to value is written as a raw header through the Headers
                    ' collection, in the same Name <address> form as To and From.
                    NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                Else
                    NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                End If
            Else
                'Do nothing
            End If

            'Populate the subject field
            If ReceivedMessageSubject <> "" Then
                NewMailMessage.Subject = ReceivedMessageSubject
            Else
                'Do nothing, the subject has already been defined as an empty string
            End If

            'Set the body format to the plaintext format
            NewMailMessage.BodyFormat = System.Web.Mail.MailFormat.Text

            'Populate the importance field
            If ReceivedImportance.Trim.ToLower = "low" Then
                NewMailMessage.Priority = System.Web.Mail.MailPriority.Low
            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                NewMailMessage.Priority = System.Web.Mail.MailPriority.Normal
            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                NewMailMessage.Priority = System.Web.Mail.MailPriority.High
            Else
                NewMailMessage.Priority = System.Web.Mail.MailPriority.Normal
            End If

            'Populate the message body (with a blank gap before and after the message text)
            NewMailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

            'Set the authentication mode to NTLM authentication
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "2")

            'Set the username to be used for authentication
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)

            'Set the user password to be used for authentication
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

            'Set the SSL port
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")
            ' The port goes in as the string "443" alongside smtpusessl "true". Servers that
            ' expect SMTP over SSL on another port will not be reached with these settings.
            NewMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", "443")

            'Add any optional attachments
            Dim AllAttachmentsAddedSuccessfullyBoolean As Boolean = False
            ' Repeats the first pass's checks for each entry, so a file that has vanished since
            ' validation is caught before or during attachment.
            If Not ReceivedAttachmentsArrayList Is Nothing Then
                If ReceivedAttachmentsArrayList.Count > 0 Then
                    Dim SendAttachmentCounterInteger As Integer = 0
                    Dim SendAttachmentInvalidFilePathBoolean As Boolean = False
                    For SendAttachmentCounterInteger = 0 To ReceivedAttachmentsArrayList.Count - 1 Step 1
                        If ReceivedAttachmentsArrayList.Item(SendAttachmentCounterInteger) <> Nothing Then
                            If ReceivedAttachmentsArrayList.Item(SendAttachmentCounterInteger) <> "" Then
                                If IsFilePathValid(ReceivedAttachmentsArrayList.Item(SendAttachmentCounterInteger)) = True Then
                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(SendAttachmentCounterInteger))) = True Then
                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(SendAttachmentCounterInteger)) = False Then
                                            SendAttachmentInvalidFilePathBoolean = True
                                        Else
                                            'Add this valid file as an attachment, since it has been confirmed to exist
                                            Try
                                                ' The MailAttachment constructor can throw, for
                                                ' example when the file cannot be opened. That
                                                ' failure is caught here and marks the attachment
                                                ' set as failed instead of abandoning the loop.
                                                NewMailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList.Item(SendAttachmentCounterInteger)))
                                            Catch SendEmailAttachMessageToEmailRecipientException As Exception
                                                SendAttachmentInvalidFilePathBoolean = True
                                            End Try
                                        End If
                                    Else
                                        SendAttachmentInvalidFilePathBoolean = True
                                    End If
                                Else
                                    SendAttachmentInvalidFilePathBoolean = True
                                End If
                            Else
                                SendAttachmentInvalidFilePathBoolean = True
                            End If
                        Else
                            SendAttachmentInvalidFilePathBoolean = True
                        End If
                    Next SendAttachmentCounterInteger
                    ' Any entry that failed at this stage blocks sending. Attachments already
                    ' added to the message are discarded along with it.
                    If SendAttachmentInvalidFilePathBoolean = True Then
                        AllAttachmentsAddedSuccessfullyBoolean = False
                    Else
                        AllAttachmentsAddedSuccessfullyBoolean = True
                    End If
                Else
                    'There are no attachments to add
                    AllAttachmentsAddedSuccessfullyBoolean = False
                End If
            Else
                'There are no attachments to add
                AllAttachmentsAddedSuccessfullyBoolean = True
            End If
            ' Sending only happens when AllAttachmentsAddedSuccessfullyBoolean is True. The else
            ' branch exits with the result still False.
            If AllAttachmentsAddedSuccessfullyBoolean = True Then
                'Send the message using the specified SMTP server
                Try
                    ' SmtpMail.SmtpServer is a shared setting, so the server assignment and Send
                    ' sit under one lock on the SmtpMail type. This stops another thread in this
                    ' process from changing the server between the two steps.
                    SyncLock GetType(System.Web.Mail.SmtpMail)
                        System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                        System.Web.Mail.SmtpMail.Send(NewMailMessage)
                    End SyncLock
                    ' Reached only when Send returns without throwing. Acceptance by the server is
                    ' the only success signal available here.
                    SendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = True
                Catch SendEmailMessageToEmailRecipientException As Exception
                    'Error, message could not be sent
                    SendSSLAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M = False
                End Try
            Else
                ' Leaves with the initial False result because an attachment could not be added.
                Exit Function
            End If

        Catch SendMessageException As Exception
            'Error, message could not be sent
            Exit Function
        End Try

    End Function



End Class
