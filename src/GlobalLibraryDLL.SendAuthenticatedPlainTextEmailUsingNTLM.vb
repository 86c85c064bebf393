' Sends one plain-text email through System.Web.Mail's SmtpMail, signing in to the SMTP server
' with a username and password, and reports success as a Boolean. The arguments go through a fixed
' chain of nested checks: recipient, sender, reply-to, subject, body, importance, server,
' attachments, then credentials. Any failed check sets the result to False, and control drops
' through the matching Else to the single Return. Attachment paths are checked twice: once before
' the message is built, and again while each file is attached. The server address is written to
' SmtpMail's shared SmtpServer property and the message is sent inside one lock. True is returned
' only after Send completes without throwing.
Imports System.Xml.XPath
Imports System.DirectoryServices
Imports System.Web.Mail
Imports System.Configuration

Partial Public Class GlobalLibraryDLL

    ''' <summary>
    ''' The lettered parts of the name, A to M, match the thirteen parameters in order. The
    ''' attachments list holds full server file paths. Passing Nothing for it means no attachments.
    ''' </summary>
    Public Shared Function SendAuthenticatedPlainTextEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        ' Returns TRUE or FALSE indicating success or failure

        ' ReceivedToEmailAddress cannot be left, must be in the correct format: say@somewhere.com  bla@bla.org
        ' ReceivedToDisplayName can be left, however must be a valid value (only letters (upper or lower-case), spaces, 

        ' ReceivedFromEmailAddress cannot be left, must be in the correct format: say@somewhere.com  bla@bla.org
        ' ReceivedFromDisplayName can be left, however must be a valid value (only letters (upper or lower-case), spaces, 

        ' ReceivedReplyToEmailAddress can be left, however must be in the correct format: say@somewhere.com  bla@bla.org
        ' ReceivedReplyToDisplayName can be left, however must be a valid value (only letters (upper or lower-case), spaces, 

        ' ReceivedMessageSubject can be left, however must be a valid value (this value just needs to exist)

        ' ReceivedImportance cannot be left, must be any of the following: Low, Normal, High

        ' ReceivedBodyString cannot be left

        ' ReceivedSMTPServerAddress cannot be left (mail.something.domain.topleveldomain / IP address)

        Dim ReturnValueToCaller As Boolean = False

        ' In Visual Basic, comparing a String to Nothing with <> treats Nothing as an empty
        ' string. So this test fails for both a null and an empty address, and the method returns
        ' False from the last Else.
        If ReceivedToEmailAddress <> Nothing Then
            If ReceivedToEmailAddress <> "" Then
                If IsEmailAddressValid(ReceivedToEmailAddress) = True Then

                    ' Display names use IsNot Nothing, which is a reference test, unlike the <>
                    ' tests used for addresses. A null display name is rejected here. To leave a
                    ' name out, the caller must pass "" instead, and the next line accepts it.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' Or does not short-circuit, so IsForenameSurnameValid is called even when
                        ' the name is "". The "= """ clause then accepts an empty name whatever
                        ' that validator returns.
                        If IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then

                            ' The sender address gets the same three-step test as the recipient:
                            ' not Nothing, not empty, and accepted by IsEmailAddressValid.
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then

                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            If IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then

                                                ' Reply-To is optional. Nothing is rejected, ""
                                                ' means no Reply-To header is added, and any other
                                                ' value must pass IsEmailAddressValid.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    If (IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "") Then

                                                        ' The reply-to display name follows the same rule as
                                                        ' the other display names. It is only used when the
                                                        ' reply-to address itself is non-empty.
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            If (IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "") Then

                                                                ' The subject only has to be non-null. Any string,
                                                                ' including "", is accepted without checking its
                                                                ' content.
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    ' The body must be non-empty. It is not trimmed, so
                                                                    ' a body made only of spaces or line breaks still
                                                                    ' passes.
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        If ReceivedMessageBodyString <> "" Then

                                                                            If ReceivedImportance <> Nothing Then
                                                                                If ReceivedImportance <> "" Then

                                                                                    ' The test trims and lower-cases the value before
                                                                                    ' comparing, so " High " and "LOW" are accepted. A
                                                                                    ' value such as "urgent" fails and returns False
                                                                                    ' from the Else for this check.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then

                                                                                        ' Only presence is checked for the server address,
                                                                                        ' not its format. An unreachable or misspelled host
                                                                                        ' shows up later as an exception from Send, which
                                                                                        ' gives False.
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                ' This first attachment pass runs before any
                                                                                                ' MailMessage is created. A bad path therefore fails
                                                                                                ' the whole call without building the message or
                                                                                                ' checking the credentials.
                                                                                                Dim allAttachmentsValidAndExisting As Boolean = False

                                                                                                ' Nothing for the list is treated as "no
                                                                                                ' attachments" and counts as valid.
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then

                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                        Dim counter As Integer = 0

                                                                                                        Dim InvalidAttachmentAtLeastOnceEncountered As Boolean = False

                                                                                                        ' The loop does not stop at the first bad entry. It
                                                                                                        ' sets the flag and keeps going, so the outcome
                                                                                                        ' depends only on whether any entry failed. For
                                                                                                        ' example, with three paths where only the second
                                                                                                        ' file is missing, the flag ends True and the call
                                                                                                        ' returns False.
                                                                                                        For counter = 0 To ReceivedAttachmentsArrayList.Count - 1

                                                                                                            ' Each entry must be a non-empty string before the
                                                                                                            ' path checks run.
                                                                                                            If ReceivedAttachmentsArrayList(counter) <> Nothing Then

                                                                                                                If ReceivedAttachmentsArrayList(counter) <> "" Then

                                                                                                                    ' Three checks must all pass for each entry: the
                                                                                                                    ' full path must satisfy IsFilePathValid, the last
                                                                                                                    ' segment returned by
                                                                                                                    ' GetEndFilenameFromCompleteFilePath must satisfy
                                                                                                                    ' IsFilenameValid, and the file must exist on the
                                                                                                                    ' server's file system.
                                                                                                                    If IsFilePathValid(ReceivedAttachmentsArrayList(counter)) = True Then
                                                                                                                        If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(counter))) = True Then
                                                                                                                            If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(counter)) = False Then
                                                                                                                                InvalidAttachmentAtLeastOnceEncountered = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            InvalidAttachmentAtLeastOnceEncountered = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        InvalidAttachmentAtLeastOnceEncountered = True
                                                                                                                    End If

                                                                                                                Else
                                                                                                                    InvalidAttachmentAtLeastOnceEncountered = True
                                                                                                                End If

                                                                                                            Else
                                                                                                                InvalidAttachmentAtLeastOnceEncountered = True
                                                                                                            End If

                                                                                                        Next

                                                                                                        ' The per-entry flag is turned into the single
                                                                                                        ' yes/no value tested after the loop.
                                                                                                        If InvalidAttachmentAtLeastOnceEncountered = True Then
                                                                                                            allAttachmentsValidAndExisting = False
                                                                                                        Else
                                                                                                            allAttachmentsValidAndExisting = True
                                                                                                        End If

                                                                                                    Else ' ReceivedAttachmentsArrayList.Count = 0
                                                                                                        allAttachmentsValidAndExisting = False
                                                                                                    End If

                                                                                                Else
                                                                                                    ' No attachment list at all lets the send go ahead
                                                                                                    ' as a message without attachments.
                                                                                                    allAttachmentsValidAndExisting = True
                                                                                                End If

                                                                                                ' Credentials are checked only after the attachments
                                                                                                ' pass.
                                                                                                If allAttachmentsValidAndExisting = True Then

                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        If ReceivedUsername <> "" Then

                                                                                                            ' The username is rejected if it contains a space,
                                                                                                            ' tab, carriage return or line feed anywhere. For
                                                                                                            ' example, a name with an embedded tab fails here
                                                                                                            ' and returns False.
                                                                                                            If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then

                                                                                                                ' The password is only required to be non-empty.
                                                                                                                ' Spaces and other characters inside it are allowed.
                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    If ReceivedPassword <> "" Then

                                                                                                                        ' This Try covers building the message and the
                                                                                                                        ' second attachment pass. Any exception thrown
                                                                                                                        ' there, such as from setting an address property or
                                                                                                                        ' adding a field, turns into False in the matching
                                                                                                                        ' Catch.
                                                                                                                        Try

                                                                                                                            ' The message object is created only after every
                                                                                                                            ' argument has passed.
                                                                                                                            Dim objMailMessage As MailMessage = New MailMessage()

                                                                                                                            ' With a display name, the recipient is written as
                                                                                                                            ' "Display Name <address>". With an empty name, the
                                                                                                                            ' bare address is used.
                                                                                                                            If ReceivedToDisplayName <> "" Then
                                                                                                                                objMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                objMailMessage.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            ' The sender uses the same "Display Name <address>"
                                                                                                                            ' rule as the recipient.
                                                                                                                            If ReceivedFromDisplayName <> "" Then
                                                                                                                                objMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                objMailMessage.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            ' Reply-To is set as a raw header in the message's
                                                                                                                            ' Headers collection. It is added only when an
                                                                                                                            ' address was supplied, and it uses the same
                                                                                                                            ' name-and-brackets form when a reply-to display
                                                                                                                            ' name is also present.
                                                                                                                            If ReceivedReplyToEmailAddress <> "" Then ' This is not a mandatory field in the .NET API for MailMessage, added header here to optionally set the Reply-To value.
                                                                                                                                If ReceivedReplyToDisplayName <> "" Then
                                                                                                                                    objMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    objMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                            ' An empty subject leaves the Subject property at
                                                                                                                            ' whatever MailMessage starts with.
                                                                                                                            If ReceivedMessageSubject <> "" Then
                                                                                                                                objMailMessage.Subject = ReceivedMessageSubject
                                                                                                                            End If

                                                                                                                            ' The message is always sent as plain text, never
                                                                                                                            ' HTML.
                                                                                                                            objMailMessage.BodyFormat = MailFormat.Text

                                                                                                                            ' The importance uses the same trimmed, lower-cased
                                                                                                                            ' comparison as the earlier check, so each of the
                                                                                                                            ' three accepted words maps straight to its
                                                                                                                            ' MailPriority value.
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                objMailMessage.Priority = MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                objMailMessage.Priority = MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                objMailMessage.Priority = MailPriority.High
                                                                                                                            Else
                                                                                                                                objMailMessage.Priority = MailPriority.Normal ' default to normal
                                                                                                                            End If

                                                                                                                            ' The body is wrapped in two blank lines before and
                                                                                                                            ' after. For example, a body of "Hi" (2 characters)
                                                                                                                            ' becomes 10 characters: four line-break characters,
                                                                                                                            ' "Hi", then four more.
                                                                                                                            objMailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                                            ' Set authentication method, username and password
                                                                                                                            objMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "2") ' Value "2" means NTLM
                                                                                                                            ' The username and password go into the message's
                                                                                                                            ' own Fields collection as CDO configuration values,
                                                                                                                            ' next to the authentication-mode field. Unlike the
                                                                                                                            ' server address, they belong to this message object
                                                                                                                            ' and not to shared state.
                                                                                                                            objMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            objMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                                            ' The second pass checks each path again just before
                                                                                                                            ' attaching it, because a file that existed during
                                                                                                                            ' the first pass may be gone now. Any failure here
                                                                                                                            ' stops the send.
                                                                                                                            Dim allAttachmentsExisted As Boolean = False

                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then

                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                                                    Dim counter As Integer = 0

                                                                                                                                    Dim fileDoesNotExistAtLeastOnceEncountered As Boolean = False

                                                                                                                                    ' As in the first pass, every entry is visited even
                                                                                                                                    ' after one fails. The flag only records whether at
                                                                                                                                    ' least one failed.
                                                                                                                                    For counter = 0 To ReceivedAttachmentsArrayList.Count - 1

                                                                                                                                        If ReceivedAttachmentsArrayList(counter) <> Nothing Then

                                                                                                                                            If ReceivedAttachmentsArrayList(counter) <> "" Then

                                                                                                                                                If IsFilePathValid(ReceivedAttachmentsArrayList(counter)) = True Then
                                                                                                                                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(counter))) = True Then
                                                                                                                                                        ' The existence test is repeated right before the
                                                                                                                                                        ' attachment is created.
                                                                                                                                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(counter)) = True Then

                                                                                                                                                            Try
                                                                                                                                                                ' The MailAttachment is built from the full path and
                                                                                                                                                                ' added to the message. Any exception while building
                                                                                                                                                                ' or adding it is caught inside the loop, so the
                                                                                                                                                                ' other entries are still processed.
                                                                                                                                                                objMailMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList(counter)))
                                                                                                                                                            Catch ex As Exception
                                                                                                                                                                ' A failure while attaching is recorded in the same
                                                                                                                                                                ' flag as a missing file, so either one blocks the
                                                                                                                                                                ' send.
                                                                                                                                                                fileDoesNotExistAtLeastOnceEncountered = True
                                                                                                                                                            End Try

                                                                                                                                                        Else
                                                                                                                                                            fileDoesNotExistAtLeastOnceEncountered = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        fileDoesNotExistAtLeastOnceEncountered = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    fileDoesNotExistAtLeastOnceEncountered = True
                                                                                                                                                End If

                                                                                                                                            Else
                                                                                                                                                fileDoesNotExistAtLeastOnceEncountered = True
                                                                                                                                            End If

                                                                                                                                        Else
                                                                                                                                            fileDoesNotExistAtLeastOnceEncountered = True
                                                                                                                                        End If

                                                                                                                                    Next

                                                                                                                                    ' The flag is collapsed into the value that decides
                                                                                                                                    ' whether Send is called.
                                                                                                                                    If fileDoesNotExistAtLeastOnceEncountered = True Then
                                                                                                                                        allAttachmentsExisted = False
                                                                                                                                    Else
                                                                                                                                        allAttachmentsExisted = True
                                                                                                                                    End If

                                                                                                                                Else
                                                                                                                                    allAttachmentsExisted = False
                                                                                                                                End If

                                                                                                                            Else
                                                                                                                                allAttachmentsExisted = True
                                                                                                                            End If

                                                                                                                            ' Send is only reached when every listed file was
                                                                                                                            ' attached, or when no list was given.
                                                                                                                            If allAttachmentsExisted = True Then

                                                                                                                                Try

                                                                                                                                    ' SmtpMail.SmtpServer is a shared property. The
                                                                                                                                    ' value set here applies to every send in the
                                                                                                                                    ' process until it is set again, so it is set and
                                                                                                                                    ' used under a lock that every sender here takes.
                                                                                                                                    SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                                                        ' Setting the server and calling Send inside the
                                                                                                                                        ' same lock means no other sender using this lock
                                                                                                                                        ' can change the server between these two lines.
                                                                                                                                        SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                                        SmtpMail.Send(objMailMessage)
                                                                                                                                    End SyncLock

                                                                                                                                    ' This is the only place where the result becomes
                                                                                                                                    ' True, and it is reached only after Send returns
                                                                                                                                    ' without throwing.
                                                                                                                                    ReturnValueToCaller = True

                                                                                                                                Catch ex As Exception

                                                                                                                                    ' Any exception from Send, such as the server being
                                                                                                                                    ' unreachable or the sign-in being refused, is
                                                                                                                                    ' turned into False instead of being passed to the
                                                                                                                                    ' caller.
                                                                                                                                    ReturnValueToCaller = False

                                                                                                                                End Try

                                                                                                                            Else
                                                                                                                                ' The message was built but never sent because an
                                                                                                                                ' attachment failed during the second pass.
                                                                                                                                ReturnValueToCaller = False
                                                                                                                            End If

                                                                                                                        Catch ex As Exception
                                                                                                                            ' Exceptions from building the message end up here
                                                                                                                            ' and give False, the same result as a failed check.
                                                                                                                            ReturnValueToCaller = False
                                                                                                                        End Try

                                                                                                                    Else
                                                                                                                        ' This Else handles a failed password test. Like
                                                                                                                        ' every Else from here out to the last one, it sets
                                                                                                                        ' False and falls through to the single Return. The
                                                                                                                        ' caller therefore cannot tell which check failed.
                                                                                                                        ReturnValueToCaller = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ReturnValueToCaller = False
                                                                                                                End If

                                                                                                            Else
                                                                                                                ' The username contained whitespace or a line-break
                                                                                                                ' character.
                                                                                                                ReturnValueToCaller = False
                                                                                                            End If

                                                                                                        Else
                                                                                                            ReturnValueToCaller = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        ReturnValueToCaller = False
                                                                                                    End If

                                                                                                Else
                                                                                                    ' The first attachment pass found at least one entry
                                                                                                    ' that was empty, malformed or missing. No message
                                                                                                    ' was built.
                                                                                                    ReturnValueToCaller = False
                                                                                                End If

                                                                                            Else
                                                                                                ReturnValueToCaller = False
                                                                                            End If
                                                                                        Else
                                                                                            ReturnValueToCaller = False
                                                                                        End If
                                                                                    Else
                                                                                        ' The importance was not low, normal or high after
                                                                                        ' trimming and lower-casing.
                                                                                        ReturnValueToCaller = False
                                                                                    End If
                                                                                Else
                                                                                    ReturnValueToCaller = False
                                                                                End If
                                                                            Else
                                                                                ReturnValueToCaller = False
                                                                            End If
                                                                        Else
                                                                            ReturnValueToCaller = False
                                                                        End If
                                                                    Else
                                                                        ReturnValueToCaller = False
                                                                    End If
                                                                Else
                                                                    ' A null subject is rejected even though an empty
                                                                    ' one is allowed.
                                                                    ReturnValueToCaller = False
                                                                End If
                                                            Else
                                                                ' The reply-to display name was non-empty but
                                                                ' rejected by IsForenameSurnameValid.
                                                                ReturnValueToCaller = False
                                                            End If
                                                        Else
                                                            ReturnValueToCaller = False
                                                        End If
                                                    Else
                                                        ' The reply-to address was non-empty but rejected by
                                                        ' IsEmailAddressValid.
                                                        ReturnValueToCaller = False
                                                    End If
                                                Else
                                                    ReturnValueToCaller = False
                                                End If
                                            Else
                                                ReturnValueToCaller = False
                                            End If
                                        Else
                                            ReturnValueToCaller = False
                                        End If
                                    Else
                                        ReturnValueToCaller = False
                                    End If
                                Else
                                    ReturnValueToCaller = False
                                End If
                            Else
                                ReturnValueToCaller = False
                            End If
                        Else
                            ReturnValueToCaller = False
                        End If
                    Else
                        ' A null recipient display name ends here. Callers must pass "" to omit
                        ' it.
                        ReturnValueToCaller = False
                    End If
                Else
                    ReturnValueToCaller = False
                End If
            Else
                ReturnValueToCaller = False
            End If
        Else
            ' The recipient address was Nothing or empty, which is the first check made.
            ReturnValueToCaller = False
        End If

        ' This is the single exit point. Every path through the nested checks has already set the
        ' result, and it starts as False.
        Return ReturnValueToCaller

    End Function

End Class
