' Shared validation and file-handling helpers on the partial GlobalLibraryDLL class. They check
' the syntax of email addresses, hostnames and file extensions, move one file into an existing
' folder, and send an HTML email through System.Web.Mail without SMTP authentication. Every
' function returns only a Boolean, never the reason for a rejection: each rule is a nested If
' whose Else sets the result to False. The checkers start from True and are only lowered, while
' the move and send functions start from False and set True only after the underlying call returns
' without throwing. The send function runs its addresses through IsEmailAddressValid and, like the
' move, relies on the class's path, filename and file-existence checks before touching the file
' system.
Imports System.IO
Imports System.Web
Imports System.Web.Mail

Partial Public Class GlobalLibraryDLL

#Region "Functions - Independant"

    Public Shared Function IsEmailAddressValid(ByVal ReceivedEmailAddress As String) As Boolean
        ' Only ever lowered, never set back to True, so a failure found by one rule sticks even
        ' though later rules keep running.
        Dim ReturnValue As Boolean = True
        ' In Visual Basic a String compared with Nothing treats Nothing as "", so this test is
        ' already False for both null and empty input.
        If ReceivedEmailAddress <> Nothing Then
            If ReceivedEmailAddress <> "" Then
                ' Besides setting a minimum length, this keeps the Substring calls at Length - 4
                ' and Length - 2 below from starting at a negative index.
                If ReceivedEmailAddress.Length >= 6 Then
                    ReceivedEmailAddress = ReceivedEmailAddress.ToLower()
                    ' Any character missing from this list, such as '+', a space or an accented
                    ' letter, makes the address invalid.
                    Dim ArrayAllowedCharacters As String() = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z", "-", "_", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "@", "."}
                    Dim i As Integer = 0
                    Dim a As Integer = 0
                    Dim FoundMatch As Integer = 0
                    ' Each character is compared with every allowed entry. An unmatched character
                    ' sets the result to False, but the loop still runs to the end and the
                    ' structural rules below still run.
                    For a = 0 To ReceivedEmailAddress.Length - 1
                        FoundMatch = 0
                        For i = 0 To ArrayAllowedCharacters.Length - 1
                            If ReceivedEmailAddress.Substring(a, 1) = ArrayAllowedCharacters(i) Then
                                ' -1 serves as the "found" marker; only zero versus non-zero is
                                ' ever tested.
                                FoundMatch = -1
                            End If
                        Next i
                        If FoundMatch = 0 Then ReturnValue = False
                    Next a

                    If ReceivedEmailAddress.IndexOf("@") <> -1 Then
                        ' IndexOf only proves that at least one '@' exists, so the '@' characters
                        ' are counted one by one to enforce exactly one.
                        Dim NumberOfSymbols As Integer = 0
                        For a = 0 To ReceivedEmailAddress.Length - 1
                            If ReceivedEmailAddress.Substring(a, 1) = "@" Then NumberOfSymbols = NumberOfSymbols + 1
                        Next a
                        If NumberOfSymbols = 1 Then
                            If ReceivedEmailAddress.Substring(0, 1) <> "@" Then
                                If ReceivedEmailAddress.Substring(ReceivedEmailAddress.Length - 1, 1) <> "@" And ReceivedEmailAddress.Substring(ReceivedEmailAddress.Length - 2, 1) <> "@" And ReceivedEmailAddress.Substring(ReceivedEmailAddress.Length - 3, 1) <> "@" And ReceivedEmailAddress.Substring(ReceivedEmailAddress.Length - 4, 1) <> "@" Then
                                    If ReceivedEmailAddress.IndexOf(".") <> -1 Then
                                        ' A dot directly before or after the '@' would leave the
                                        ' local part ending in a dot or the domain starting with
                                        ' one.
                                        If ReceivedEmailAddress.IndexOf(".@") = -1 And ReceivedEmailAddress.IndexOf("@.") = -1 Then
                                            ' Consecutive dots are refused anywhere, in the local
                                            ' part as well as in the domain.
                                            If ReceivedEmailAddress.IndexOf("..") = -1 Then
                                                If ReceivedEmailAddress.Substring(0, 1) <> "." Then
                                                    If ReceivedEmailAddress.Substring(ReceivedEmailAddress.Length - 1, 1) <> "." And ReceivedEmailAddress.Substring(ReceivedEmailAddress.Length - 2, 1) <> "." Then
                                                        ReceivedEmailAddress = ReceivedEmailAddress.Substring(ReceivedEmailAddress.IndexOf("@") + 1, ReceivedEmailAddress.Length - 1 - ReceivedEmailAddress.IndexOf("@"))
                                                        ' The earlier dot rule could be met by a dot in the
                                                        ' local part alone, so the domain is checked for a
                                                        ' dot of its own.
                                                        If ReceivedEmailAddress.IndexOf(".") <> -1 Then
                                                            ' Cuts the domain down to the text after its last
                                                            ' dot, so "cd.ef.gh" yields "gh", which is then
                                                            ' examined one character at a time.
                                                            ReceivedEmailAddress = ReceivedEmailAddress.Substring(ReceivedEmailAddress.LastIndexOf(".") + 1, ReceivedEmailAddress.Length - 1 - ReceivedEmailAddress.LastIndexOf("."))
                                                            For a = 0 To ReceivedEmailAddress.Length - 1
                                                                ' The loop does not stop at the first rejected
                                                                ' character, but a single rejection is enough for
                                                                ' the function to return False.
                                                                If IsCharacterAnAlphaCharacter(ReceivedEmailAddress.Substring(a, 1)) = False Then ReturnValue = False
                                                            Next a
                                                        Else
                                                            ' Domain without a dot, as in "ab.cd@localhost".
                                                            ReturnValue = False
                                                        End If
                                                    Else
                                                        ' The last or second-to-last character is a dot.
                                                        ReturnValue = False
                                                    End If
                                                Else
                                                    ' The address begins with a dot.
                                                    ReturnValue = False
                                                End If
                                            Else
                                                ' The address contains "..".
                                                ReturnValue = False
                                            End If
                                        Else
                                            ' A dot is adjacent to the '@'.
                                            ReturnValue = False
                                        End If
                                    Else
                                        ' The address contains no dot at all.
                                        ReturnValue = False
                                    End If
                                Else
                                    ' Fewer than four characters follow the '@'.
                                    ReturnValue = False
                                End If
                            Else
                                ' The address starts with '@', leaving an empty local part.
                                ReturnValue = False
                            End If
                        Else
                            ' More than one '@' was counted.
                            ReturnValue = False
                        End If
                    Else
                        ' The address has no '@'.
                        ReturnValue = False
                    End If
                Else
                    ' The address is shorter than six characters.
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ' Null or empty input.
            ReturnValue = False
        End If
        ' This is the only return, so the result reflects every rule evaluated above.
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Checks every argument, builds a System.Web.Mail MailMessage with an HTML body and hands it
    ''' to SmtpMail with no credentials, returning True only if Send returns normally. Display
    ''' names, the reply-to address and the subject may be "" but not Nothing. The body and
    ''' importance must be non-empty, and importance must be low, normal or high after trimming, in
    ''' any letter case. A Nothing attachment list means no attachments, while an empty list is
    ''' rejected.
    ''' </summary>
    Public Shared Function SendUnAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList) As Boolean
        ' Only a completed send sets this to True; every rejected argument and every caught
        ' exception leaves or sets it False.
        Dim ReturnValue As Boolean = False
        'Checks all the passed data
        If ReceivedToEmailAddress <> Nothing Then
            ' Together with the <> Nothing test just above, which already treats Nothing and ""
            ' alike, this rejects a missing recipient address.
            If ReceivedToEmailAddress <> "" Then
                ' The recipient must also satisfy every IsEmailAddressValid rule, so an address
                ' containing '+' is rejected here.
                If IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    ' IsNot Nothing is a reference test, unlike <> Nothing, so an empty display
                    ' name passes it and only a null one is rejected.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' Or does not short-circuit, so IsForenameSurnameValid is still called for
                        ' an empty name. An empty name is accepted and later leaves the To value
                        ' as the bare address.
                        If IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    ' The sender address goes through the same IsEmailAddressValid
                                    ' rules as the recipient.
                                    If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            If IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    ' The reply-to address is optional: "" means no
                                                    ' Reply-To header is added later, while any
                                                    ' non-empty value must be a valid address.
                                                    If IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' Same rule as the To and From names; this name is
                                                            ' only used when a reply-to address is present.
                                                            If IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then
                                                                ' Only a null subject is rejected; an empty subject
                                                                ' is accepted and leaves the Subject property unset.
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    ' Unlike the subject, the body must be non-empty,
                                                                    ' and this <> Nothing test already rejects both null
                                                                    ' and "".
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        If ReceivedMessageBodyString <> "" Then
                                                                            If ReceivedImportance <> Nothing Then
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Because the value is trimmed and lowercased first,
                                                                                    ' " High " is accepted, while any other word, such
                                                                                    ' as "urgent", stops the whole send.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        ' The server only has to be non-empty here, and any
                                                                                        ' exception raised while sending through it is
                                                                                        ' caught below and returned as False.
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                'Dims the variables needed for verifying all the attachments
                                                                                                Dim AllAttachmentsCheckPass As Boolean = False

                                                                                                'Tests the files listed in the attachments list to see if they are valid
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    ' A list that exists but holds no entries counts as
                                                                                                    ' a failure, unlike a Nothing list, which means "no
                                                                                                    ' attachments".
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                        'Tests all the file records to ensure that they exist before attempting to attach the files at the specified locations
                                                                                                        Dim AttachmentCount As Integer = 0
                                                                                                        ' Set by any bad entry and never cleared, so one
                                                                                                        ' failing entry fails the whole check while the loop
                                                                                                        ' still visits every entry.
                                                                                                        Dim AttachmentCheckFailure As Boolean = False
                                                                                                        For AttachmentCount = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            ' Entries come from an untyped ArrayList and are
                                                                                                            ' treated as full server file paths; null or empty
                                                                                                            ' entries fail.
                                                                                                            If ReceivedAttachmentsArrayList(AttachmentCount) <> Nothing Then
                                                                                                                If ReceivedAttachmentsArrayList(AttachmentCount) <> "" Then

                                                                                                                    'If the file exists in the list, checks that the filepath and filename are both valid
                                                                                                                    If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentCount)) = True Then
                                                                                                                        ' The filename taken from the end of the path must
                                                                                                                        ' also pass IsFilenameValid, so a well-formed folder
                                                                                                                        ' path ending in a bad name is still rejected.
                                                                                                                        If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentCount))) = True Then

                                                                                                                            'Checks whether the file exists at the specified location and if it does, does not do anything so will check the next file
                                                                                                                            If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentCount)) = True Then

                                                                                                                                'Because checks whether the file fails to exist before setting the "FAIL" value to "TRUE", only sets the verification values to "TRUE" if it fails
                                                                                                                            Else
                                                                                                                                AttachmentCheckFailure = True
                                                                                                                            End If

                                                                                                                            'If the filename is not valid, sets the failure value because something is invalid
                                                                                                                        Else
                                                                                                                            AttachmentCheckFailure = True
                                                                                                                        End If

                                                                                                                        'If the filepath is not valid, sets the failure value because something is invalid
                                                                                                                    Else
                                                                                                                        AttachmentCheckFailure = True
                                                                                                                    End If

                                                                                                                    'If the passed file record is a zero length string, sets the failure value because something is invalid
                                                                                                                Else
                                                                                                                    AttachmentCheckFailure = True
                                                                                                                End If

                                                                                                                'If the passed file record is nothing, sets the failure value because something is invalid
                                                                                                            Else
                                                                                                                AttachmentCheckFailure = True
                                                                                                            End If
                                                                                                        Next AttachmentCount

                                                                                                        'Uses the failure value to determine whether all file records are valid
                                                                                                        If AttachmentCheckFailure = True Then
                                                                                                            ' At least one entry failed, so no message is built
                                                                                                            ' and nothing is sent.
                                                                                                            AllAttachmentsCheckPass = False
                                                                                                        Else
                                                                                                            AllAttachmentsCheckPass = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' Empty attachment list.
                                                                                                        AllAttachmentsCheckPass = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' Nothing was passed for the list, so the email goes
                                                                                                    ' out without attachments.
                                                                                                    AllAttachmentsCheckPass = True
                                                                                                End If

                                                                                                'If the attachments check was successful, carries on sending the email
                                                                                                If AllAttachmentsCheckPass = True Then
                                                                                                    ' Any exception while building the message is turned
                                                                                                    ' into a False return; the send itself has its own
                                                                                                    ' Try further in, so reaching this handler means
                                                                                                    ' nothing was sent.
                                                                                                    Try
                                                                                                        ' Recipient, sender and reply-to are written below
                                                                                                        ' as formatted strings rather than address objects.
                                                                                                        Dim NewMailMessage As New Mail.MailMessage()
                                                                                                        'Constructs email in memory
                                                                                                        'Sets the from and to addresses
                                                                                                        If ReceivedToDisplayName <> "" Then
                                                                                                            ' Produces the "Name <address>" form; with an empty
                                                                                                            ' name the bare address is used instead.
                                                                                                            NewMailMessage.To = ReceivedToDisplayName + " <" + ReceivedToEmailAddress + ">"
                                                                                                        Else
                                                                                                            NewMailMessage.To = ReceivedToEmailAddress
                                                                                                        End If

                                                                                                        ' The sender uses the same name-and-address
                                                                                                        ' formatting as the recipient.
                                                                                                        If ReceivedFromDisplayName <> "" Then
                                                                                                            NewMailMessage.From = ReceivedFromDisplayName + " <" + ReceivedFromEmailAddress + ">"
                                                                                                        Else
                                                                                                            NewMailMessage.From = ReceivedFromEmailAddress
                                                                                                        End If

                                                                                                        'Adds the reply to email address
                                                                                                        If ReceivedReplyToEmailAddress <> "" Then
                                                                                                            If ReceivedReplyToDisplayName <> "" Then
                                                                                                                ' Reply-To is written through the Headers collection
                                                                                                                ' in the same "Name <address>" form, and no header
                                                                                                                ' is added when the reply-to address is empty.
                                                                                                                NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName + " <" + ReceivedReplyToEmailAddress + ">")
                                                                                                            Else
                                                                                                                NewMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                            End If
                                                                                                        End If

                                                                                                        'Sets the email subject
                                                                                                        If ReceivedMessageSubject <> "" Then
                                                                                                            ' An empty subject leaves the property at its
                                                                                                            ' default.
                                                                                                            NewMailMessage.Subject = ReceivedMessageSubject
                                                                                                        End If

                                                                                                        'Sets the body format to HTML
                                                                                                        NewMailMessage.BodyFormat = Mail.MailFormat.Html

                                                                                                        'Sets the email importance
                                                                                                        If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                            ' Maps the importance word, already validated above,
                                                                                                            ' to the matching MailPriority value.
                                                                                                            NewMailMessage.Priority = Mail.MailPriority.Low
                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                            NewMailMessage.Priority = Mail.MailPriority.Normal
                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                            NewMailMessage.Priority = Mail.MailPriority.High
                                                                                                        Else
                                                                                                            ' The importance check above guarantees that one of
                                                                                                            ' the three words matched, so this branch only keeps
                                                                                                            ' Normal as a fallback.
                                                                                                            NewMailMessage.Priority = Mail.MailPriority.Normal
                                                                                                        End If

                                                                                                        'Sets the body of the email
                                                                                                        NewMailMessage.Body = vbCrLf + vbCrLf + ReceivedMessageBodyString + vbCrLf + vbCrLf

                                                                                                        'Attaches the files listed in the passed attachment file attachment array list
                                                                                                        Dim AttachmentsAddedCheckPass As Boolean = False
                                                                                                        ' Attachments are checked a second time and only now
                                                                                                        ' added, so a file removed after the first pass is
                                                                                                        ' caught by the existence test here.
                                                                                                        If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                            If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                                'Tests all the file records to ensure that they exist before attempting to attach the files at the specified locations
                                                                                                                Dim AttachmentCount As Integer = 0
                                                                                                                ' This flag is separate from the one in the
                                                                                                                ' validation pass. Any entry that fails here,
                                                                                                                ' including one whose MailAttachment cannot be
                                                                                                                ' created, stops the send.
                                                                                                                Dim AttachmentCheckFailure As Boolean = False
                                                                                                                For AttachmentCount = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                    If ReceivedAttachmentsArrayList(AttachmentCount) <> Nothing Then
                                                                                                                        If ReceivedAttachmentsArrayList(AttachmentCount) <> "" Then

                                                                                                                            'If the file exists in the list, attempts to add the file path to the attachments attachment list
                                                                                                                            If IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentCount)) = True Then
                                                                                                                                If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentCount))) = True Then

                                                                                                                                    'Checks whether the file exists at the specified location and if it does, checks if it can add it to the attachments attachment list, else rejects the process
                                                                                                                                    If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentCount)) = True Then
                                                                                                                                        ' An exception from creating or adding the
                                                                                                                                        ' MailAttachment is recorded as a failure rather
                                                                                                                                        ' than propagated, so the loop still finishes and
                                                                                                                                        ' the message is simply not sent.
                                                                                                                                        Try
                                                                                                                                            'Attaches the specified file to the email
                                                                                                                                            NewMailMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList(AttachmentCount)))
                                                                                                                                        Catch ex As Exception
                                                                                                                                            AttachmentCheckFailure = True
                                                                                                                                        End Try

                                                                                                                                        'If the file does not exist, rejects the process
                                                                                                                                    Else
                                                                                                                                        AttachmentCheckFailure = True
                                                                                                                                    End If

                                                                                                                                    'If the filename is not valid, rejects the process
                                                                                                                                Else
                                                                                                                                    AttachmentCheckFailure = True
                                                                                                                                End If

                                                                                                                                'If the filepath is not valid, rejects the process
                                                                                                                            Else
                                                                                                                                AttachmentCheckFailure = True
                                                                                                                            End If

                                                                                                                            'If the passed file record is a zero length string, rejects the process
                                                                                                                        Else
                                                                                                                            AttachmentCheckFailure = True
                                                                                                                        End If

                                                                                                                        'If the passed file record is nothing, rejects the process
                                                                                                                    Else
                                                                                                                        AttachmentCheckFailure = True
                                                                                                                    End If
                                                                                                                Next AttachmentCount

                                                                                                                'Uses the failure value to determine whether all file records are valid
                                                                                                                If AttachmentCheckFailure = True Then
                                                                                                                    AttachmentsAddedCheckPass = False
                                                                                                                Else
                                                                                                                    AttachmentsAddedCheckPass = True
                                                                                                                End If

                                                                                                                'If no file records are found, rejects the process
                                                                                                            Else
                                                                                                                AttachmentsAddedCheckPass = False
                                                                                                            End If

                                                                                                            'If no files need to be attached returns that the attachments check passed
                                                                                                        Else
                                                                                                            AttachmentsAddedCheckPass = True
                                                                                                        End If

                                                                                                        'If the attachments attachment check was successful, carries on sending the email
                                                                                                        If AttachmentsAddedCheckPass = True Then
                                                                                                            ' Runs only when every listed file was attached, so
                                                                                                            ' a message missing some of its attachments is not
                                                                                                            ' sent.
                                                                                                            Try
                                                                                                                ' SmtpMail.SmtpServer is a shared property. Locking
                                                                                                                ' on the SmtpMail type stops another caller that
                                                                                                                ' takes the same lock from changing the server
                                                                                                                ' between this assignment and the Send.
                                                                                                                SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                                    SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                    SmtpMail.Send(NewMailMessage)
                                                                                                                End SyncLock
                                                                                                                ' Reached only when Send returned without throwing.
                                                                                                                ReturnValue = True
                                                                                                            Catch ex As Exception
                                                                                                                ' Any exception from the send is discarded and
                                                                                                                ' reported only as False.
                                                                                                                ReturnValue = False
                                                                                                            End Try
                                                                                                        Else
                                                                                                            ReturnValue = False
                                                                                                        End If

                                                                                                    Catch ex As Exception
                                                                                                        ReturnValue = False
                                                                                                    End Try
                                                                                                Else
                                                                                                    ' The first attachment pass found a bad or missing
                                                                                                    ' file.
                                                                                                    ReturnValue = False
                                                                                                End If
                                                                                            Else
                                                                                                ReturnValue = False
                                                                                            End If
                                                                                        Else
                                                                                            ' Null or empty SMTP server address.
                                                                                            ReturnValue = False
                                                                                        End If
                                                                                    Else
                                                                                        ' The importance word is not low, normal or high.
                                                                                        ReturnValue = False
                                                                                    End If
                                                                                Else
                                                                                    ReturnValue = False
                                                                                End If
                                                                            Else
                                                                                ' Importance is missing.
                                                                                ReturnValue = False
                                                                            End If
                                                                        Else
                                                                            ReturnValue = False
                                                                        End If
                                                                    Else
                                                                        ' The body is missing or empty.
                                                                        ReturnValue = False
                                                                    End If
                                                                Else
                                                                    ' The subject is Nothing.
                                                                    ReturnValue = False
                                                                End If
                                                            Else
                                                                ' The reply-to display name is non-empty but
                                                                ' rejected by IsForenameSurnameValid.
                                                                ReturnValue = False
                                                            End If
                                                        Else
                                                            ' The reply-to display name is Nothing.
                                                            ReturnValue = False
                                                        End If
                                                    Else
                                                        ' The reply-to address is non-empty but fails
                                                        ' IsEmailAddressValid.
                                                        ReturnValue = False
                                                    End If
                                                Else
                                                    ' The reply-to address is Nothing.
                                                    ReturnValue = False
                                                End If
                                            Else
                                                ' The sender display name is non-empty but rejected
                                                ' by IsForenameSurnameValid.
                                                ReturnValue = False
                                            End If
                                        Else
                                            ' The sender display name is Nothing.
                                            ReturnValue = False
                                        End If
                                    Else
                                        ' The sender address fails IsEmailAddressValid.
                                        ReturnValue = False
                                    End If
                                Else
                                    ReturnValue = False
                                End If
                            Else
                                ' The sender address is missing.
                                ReturnValue = False
                            End If
                        Else
                            ' The recipient display name is non-empty but rejected by
                            ' IsForenameSurnameValid.
                            ReturnValue = False
                        End If
                    Else
                        ' The recipient display name is Nothing.
                        ReturnValue = False
                    End If
                Else
                    ' The recipient address fails IsEmailAddressValid.
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ' The recipient address is missing.
            ReturnValue = False
        End If

        ' True only after a completed Send.
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Validates an extension by putting "x" in front of it and passing the result to
    ''' IsFilenameValid, so the extension is held to the same rules as a whole filename: ".txt" is
    ''' tested as "x.txt" and "txt" as "xtxt". Null or empty input returns False without calling the
    ''' filename check.
    ''' </summary>
    Public Shared Function IsFileExtensionValid(ByVal ReceivedFileExtension As String) As Boolean
        Dim ReturnValue As Boolean = True
        'Tests the received file name against the filename checker
        If ReceivedFileExtension <> Nothing Then
            If ReceivedFileExtension <> "" Then
                ' The "x" gives the filename checker a non-empty name in front of the extension.
                If IsFilenameValid("x" + ReceivedFileExtension) = True Then
                    ReturnValue = True
                Else
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ReturnValue = False
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Moves a file into an existing folder under its original filename, returning True only when
    ''' File.Move completes. The target argument is a folder, not a full file path: "C:\In\a.txt"
    ''' moved to "C:\Out\" or to "C:\Out" ends up at "C:\Out\a.txt". If a file of that name already
    ''' exists in the folder, the function returns False rather than overwrite it.
    ''' </summary>
    Public Shared Function MoveFileAtFullServerFilePath_A_To_FullServerFilePath_B(ByVal ReceivedSourceFullServerFilePath As String, ByVal ReceivedTargetFullServerFilePath As String) As Boolean
        ' Only a completed File.Move sets this to True.
        Dim ReturnValue As Boolean = False
        'Checks if the passed source file path is valid
        If ReceivedSourceFullServerFilePath <> Nothing Then
            If ReceivedSourceFullServerFilePath <> "" Then
                ' Path syntax is checked before the existence test, so the file system is only
                ' queried for a well-formed path.
                If IsFilePathValid(ReceivedSourceFullServerFilePath) = True Then

                    'Checks if the file exists at the passed source path
                    If DoesFileExistAtFullServerFilePath(ReceivedSourceFullServerFilePath) = True Then

                        'Checks the passed target path is valid
                        If ReceivedTargetFullServerFilePath <> Nothing Then
                            If ReceivedTargetFullServerFilePath <> "" Then
                                ' The target must be a well-formed path and then an existing
                                ' directory; a missing folder is not created.
                                If IsFilePathValid(ReceivedTargetFullServerFilePath) = True Then

                                    'Checks if the target folder exists
                                    If DoesDirectoryExistAtFullServerFilePath(ReceivedTargetFullServerFilePath) = True Then

                                        'Fixes directory formatting in target folder depending on whether it ends in a '\' or not
                                        If ReceivedTargetFullServerFilePath.Substring(ReceivedTargetFullServerFilePath.Length - 1, 1) = "\" Then
                                            ' Strips one trailing backslash so that appending "\"
                                            ' plus the filename does not double the separator. The
                                            ' Substring is in range because the path is already
                                            ' known to be non-empty.
                                            ReceivedTargetFullServerFilePath = ReceivedTargetFullServerFilePath.Substring(0, ReceivedTargetFullServerFilePath.Length - 1)
                                        End If

                                        'Check if the target file path is valid with the filename added
                                        If IsFilePathValid(ReceivedTargetFullServerFilePath + "\" + GetEndFilenameFromCompleteFilePath(ReceivedSourceFullServerFilePath)) = True Then

                                            'Check if the file already exists at the target location with the filename added
                                            If DoesFileExistAtFullServerFilePath(ReceivedTargetFullServerFilePath + "\" + GetEndFilenameFromCompleteFilePath(ReceivedSourceFullServerFilePath)) = False Then

                                                'Attempts to move the file to the target location
                                                Try
                                                    ' The destination is rebuilt from the trimmed folder
                                                    ' and the source's end filename. If a file appears
                                                    ' there after the existence check, or the source
                                                    ' cannot be moved, File.Move throws, and the
                                                    ' exception is caught and returned as False.
                                                    File.Move(ReceivedSourceFullServerFilePath, ReceivedTargetFullServerFilePath + "\" + GetEndFilenameFromCompleteFilePath(ReceivedSourceFullServerFilePath))
                                                    ReturnValue = True
                                                Catch ex As Exception
                                                    ReturnValue = False
                                                End Try
                                            Else
                                                ' A file of the same name already exists in the
                                                ' target folder, so nothing is moved.
                                                ReturnValue = False
                                            End If
                                        Else
                                            ' The folder plus the filename does not form a valid
                                            ' path.
                                            ReturnValue = False
                                        End If
                                    Else
                                        ' The target folder does not exist.
                                        ReturnValue = False
                                    End If
                                Else
                                    ReturnValue = False
                                End If
                            Else
                                ReturnValue = False
                            End If
                        Else
                            ' The target path is missing.
                            ReturnValue = False
                        End If
                    Else
                        ' No file exists at the source path.
                        ReturnValue = False
                    End If
                Else
                    ' The source path is not well formed.
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ' The source path is missing.
            ReturnValue = False
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Accepts at most 255 characters, with no spaces and only letters (after lowercasing), digits,
    ''' '.', '-' and '_', and none of '.', '-' or '_' at either end. When dots are present, every
    ''' label between them must also be non-empty, at most 63 characters long, and must not start or
    ''' end with '-' or '_'. Example: "web-01.site.org" passes, "a..b" fails on its empty middle
    ''' label, and "-abc.org" fails on its first character.
    ''' </summary>
    Public Shared Function IsHostnameValid(ByVal ReceivedHostname As String) As Boolean
        ' Only ever lowered, and the per-label checks below run only if nothing has failed before
        ' them.
        Dim ReturnValue As Boolean = True

        'Performs base checks to ensure the data is not nothing or zero length
        If ReceivedHostname <> Nothing Then
            If ReceivedHostname <> "" Then

                'Default hostname length is 255 characters
                If ReceivedHostname.Length <= 255 Then

                    'Ensures space characters are not present in the hostname
                    If ReceivedHostname.IndexOf(" ") = -1 Then

                        'Ensures hostname only contains allowed characters
                        ReceivedHostname = ReceivedHostname.ToLower()
                        ' Unlike the email list, '@' is not allowed here; uppercase letters are
                        ' already covered by the ToLower above.
                        Dim ArrayAllowedCharacters As String() = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z", "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", ".", "-", "_"}
                        Dim i As Integer = 0
                        Dim a As Integer = 0
                        Dim FoundMatch As Integer = 0
                        ' Every character is compared with every allowed entry. One unmatched
                        ' character lowers the result, but the loop keeps going.
                        For a = 0 To ReceivedHostname.Length - 1
                            FoundMatch = 0
                            For i = 0 To ArrayAllowedCharacters.Length - 1
                                If ReceivedHostname.Substring(a, 1) = ArrayAllowedCharacters(i) Then
                                    FoundMatch = -1
                                End If
                            Next i
                            If FoundMatch = 0 Then ReturnValue = False
                        Next a

                        'Ensures the hostname does not begin or end with an invalid characters
                        If ReceivedHostname.Substring(0, 1) = "." Or ReceivedHostname.Substring(ReceivedHostname.Length - 1, 1) = "." Then
                            ' These edge checks apply to the whole string, so "site.org." is
                            ' rejected here before any label is examined.
                            ReturnValue = False
                        End If
                        If ReceivedHostname.Substring(0, 1) = "-" Or ReceivedHostname.Substring(ReceivedHostname.Length - 1, 1) = "-" Then
                            ReturnValue = False
                        End If
                        If ReceivedHostname.Substring(0, 1) = "_" Or ReceivedHostname.Substring(ReceivedHostname.Length - 1, 1) = "_" Then
                            ReturnValue = False
                        End If

                        'Checks each of the hostname subcomponents are valid
                        If ReturnValue = True Then
                            ' Labels are checked only when the name is still valid and contains a
                            ' dot, so a single-label name such as "localhost" is judged only by
                            ' the whole-string rules above.
                            If ReceivedHostname.IndexOf(".") <> -1 Then

                                'Puts the hostname into an array to perform checks on each subcomponent
                                Dim ArraySplit As String() = ReceivedHostname.Split(".".ToCharArray)
                                Dim k As Integer = 0
                                ' Each label is checked on its own; a failing label lowers the
                                ' result, but later labels are still visited.
                                For k = 0 To ArraySplit.Length - 1

                                    'Rejects any blank record that stems from the split function
                                    If ArraySplit(k) <> "" Then

                                        'Ensures maximum length for each hostname subcomponent is not exceeded
                                        If ArraySplit(k).Length > 63 Then ReturnValue = False

                                        'Ensures the subcomponent does not begin or end with an invalid character
                                        If ArraySplit(k).Substring(0, 1) = "." Or ArraySplit(k).Substring(ArraySplit(k).Length - 1, 1) = "." Then
                                            ReturnValue = False
                                        End If
                                        ' A label may not start or end with a hyphen, so "a.-b.c"
                                        ' fails on its middle label even though the whole string
                                        ' starts and ends with letters.
                                        If ArraySplit(k).Substring(0, 1) = "-" Or ArraySplit(k).Substring(ArraySplit(k).Length - 1, 1) = "-" Then
                                            ReturnValue = False
                                        End If
                                        ' Underscores follow the same edge rule as hyphens inside
                                        ' each label.
                                        If ArraySplit(k).Substring(0, 1) = "_" Or ArraySplit(k).Substring(ArraySplit(k).Length - 1, 1) = "_" Then
                                            ReturnValue = False
                                        End If
                                    Else
                                        ' An empty label can only come from two dots in a row,
                                        ' since a leading or trailing dot would already have
                                        ' failed and this loop runs only when no earlier rule has
                                        ' failed.
                                        ReturnValue = False
                                    End If
                                Next k
                            End If
                        End If
                    Else
                        ' The hostname contains a space.
                        ReturnValue = False
                    End If
                Else
                    ' The hostname is longer than 255 characters.
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ' Null or empty input.
            ReturnValue = False
        End If
        Return ReturnValue
    End Function

#End Region

End Class
