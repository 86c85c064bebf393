' Sends one authenticated plain-text email through System.Web.Mail, but only after a chain of
' nested checks on every argument; any failed check sets the result to False and skips everything
' after it. The checks run in this order: recipient, sender and Reply-To with their display names,
' then subject, body, importance, server, attachments, username and password. A call that passes
' them all builds a MailMessage, adds CDO configuration fields for authentication and an optional
' port, sets the shared SmtpMail.SmtpServer and sends. It reads GlobalCommandLineSMTPPortNumber
' and writes GlobalServerResponseString only when the send itself throws.
Imports System.IO
Imports System.Security
Imports System.Security.Permissions
Imports System.DirectoryServices
Imports System.ServiceProcess

Partial Module CommandLineSMTP
    'Code for function CLSMTPSendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M begins here.
    Private Function CLSMTPSendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean
        'This function sends an authenticated plain-text email to a specified destination email address.

        'Declare function variables.
        Dim ReturnValue As Boolean = Nothing

        'Set the success value. 
        ReturnValue = False

        'Check that the ReceivedToEmailAddress variable is not corrupt.
        If Not ReceivedToEmailAddress = Nothing Then
            ' The recipient address is mandatory and must be non-empty. The display names and the
            ' Reply-To address checked further in are different: an empty string is allowed for
            ' them.
            If Not ReceivedToEmailAddress = "" Then
                ' Format checking is delegated to GlobalLibraryDLL.IsEmailAddressValid. Only an
                ' exact True lets the call continue; any other result ends it with False and
                ' nothing is sent.
                If GlobalLibraryDLL.IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    'Check that the ReceivedToDisplayName variable is not corrupt.
                    If Not ReceivedToDisplayName Is Nothing Then
                        ' The display name must not be Nothing, but it may be empty, in which case
                        ' the To field later holds only the bare address. VB's Or does not
                        ' short-circuit, so IsForenameSurnameValid is still called with an empty
                        ' string; the Is Nothing test before it means it never receives Nothing.
                        If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedToDisplayName) Or ReceivedToDisplayName = "" Then
                            'Check that the ReceivedFromEmailAddress variable is not corrupt.
                            If Not ReceivedFromEmailAddress = Nothing Then
                                ' The sender address follows the same rule as the recipient: it
                                ' must be non-empty and then pass the email validator, or the call
                                ' returns False.
                                If Not ReceivedFromEmailAddress = "" Then
                                    ' This is the same validator used for the recipient, so
                                    ' changing what counts as a valid address affects both the To
                                    ' and From fields.
                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        'Check that the ReceivedFromDisplayName variable is not corrupt.
                                        If Not ReceivedFromDisplayName Is Nothing Then
                                            ' This is the same empty-or-valid rule as the
                                            ' recipient's display name. An empty name makes the
                                            ' From field the bare address; a non-empty name
                                            ' produces the "Name <address>" form.
                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedFromDisplayName) Or ReceivedFromDisplayName = "" Then
                                                'Check that the ReceivedReplyToEmailAddress variable is not corrupt.
                                                If Not ReceivedReplyToEmailAddress Is Nothing Then
                                                    ' An empty Reply-To address is accepted and means no
                                                    ' Reply-To header is added, while a non-empty one
                                                    ' must pass email validation. Nothing is rejected by
                                                    ' the test just above, so a caller with no Reply-To
                                                    ' must pass an empty string rather than Nothing.
                                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) Or ReceivedReplyToEmailAddress = "" Then
                                                        'Check that the ReceivedReplyToDisplayName variable is not corrupt.
                                                        If Not ReceivedReplyToDisplayName Is Nothing Then
                                                            ' The Reply-To display name is validated even when
                                                            ' the Reply-To address is empty. In that case the
                                                            ' name passes or fails here, but it is never written
                                                            ' into the message.
                                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) Or ReceivedReplyToDisplayName = "" Then
                                                                'Check that the ReceivedMessageSubject variable is not corrupt.
                                                                If Not ReceivedMessageSubject Is Nothing Then
                                                                    'Check that the ReceivedMessageBodyString variable is not corrupt.
                                                                    If Not ReceivedMessageBodyString = Nothing Then
                                                                        ' The body must contain at least one character. The
                                                                        ' subject, checked just above only for Nothing, may
                                                                        ' be an empty string, and an empty subject simply
                                                                        ' leaves the Subject property unassigned later.
                                                                        If Not ReceivedMessageBodyString = "" Then
                                                                            'Check that the ReceivedImportance variable is not corrupt.
                                                                            If Not ReceivedImportance = Nothing Then
                                                                                ' These two tests come first so that the Trim and
                                                                                ' ToLower calls on the next line never run on
                                                                                ' Nothing, which would throw.
                                                                                If Not ReceivedImportance = "" Then
                                                                                    ' Matching ignores case and surrounding whitespace,
                                                                                    ' so " High " passes and later becomes
                                                                                    ' MailPriority.High, while "urgent" or "1" fail the
                                                                                    ' whole call. The priority step repeats the same
                                                                                    ' Trim.ToLower normalisation, so the accepted words
                                                                                    ' must be kept in step in both places.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        'Check that the ReceivedSMTPServerAddress variable is not corrupt.
                                                                                        If Not ReceivedSMTPServerAddress = Nothing Then
                                                                                            ' The server address only has to be non-empty; its
                                                                                            ' format is not checked here. The string goes
                                                                                            ' unchanged into SmtpMail.SmtpServer, so a host that
                                                                                            ' cannot be reached only shows up as an exception
                                                                                            ' during Send.
                                                                                            If Not ReceivedSMTPServerAddress = "" Then
                                                                                                'Set the AttachmentsPassedChecks value. 
                                                                                                Dim AttachmentsPassedChecks As Boolean = False
                                                                                                'Check that the ReceivedAttachmentsArrayList variable is not corrupt.
                                                                                                If Not ReceivedAttachmentsArrayList Is Nothing Then
                                                                                                    ' A list that exists but holds no items fails the
                                                                                                    ' whole call, because AttachmentsPassedChecks
                                                                                                    ' stays False. Only a list that is Nothing means "no
                                                                                                    ' attachments". Callers that have nothing to attach
                                                                                                    ' must pass Nothing, not an empty ArrayList.
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                        'Set variables required to check the attachments within the ReceivedAttachmentsArrayList variable.
                                                                                                        Dim AttachmentArrayListItemCounter As Integer = Nothing
                                                                                                        ' This is the index for the validation pass over the
                                                                                                        ' attachments. The For loop drives it from 0 to
                                                                                                        ' Count - 1, so a list of three paths is checked at
                                                                                                        ' indexes 0, 1 and 2.
                                                                                                        AttachmentArrayListItemCounter = 0
                                                                                                        ' This is a sticky failure flag: any bad item sets
                                                                                                        ' it True and nothing inside the loop resets it. One
                                                                                                        ' bad path among many is therefore enough to fail
                                                                                                        ' the call.
                                                                                                        Dim AttachmentsArrayListCorrupt As Boolean = Nothing
                                                                                                        ' The flag starts False so that a list whose items
                                                                                                        ' all pass leaves it unchanged. The loop has no
                                                                                                        ' early exit, so with paths A, missing B and C, B
                                                                                                        ' sets the flag, C is still checked, and the overall
                                                                                                        ' result is failure.
                                                                                                        AttachmentsArrayListCorrupt = False
                                                                                                        'Cycle through the AttachmentsArrayList checking the attachments.
                                                                                                        For AttachmentArrayListItemCounter = 0 To ReceivedAttachmentsArrayList.Count - 1 Step 1
                                                                                                            'Check that the ReceivedAttachmentsArrayList item is not corrupt.
                                                                                                            If Not ReceivedAttachmentsArrayList.Item(AttachmentArrayListItemCounter) = Nothing Then
                                                                                                                ' Each item goes through four ordered checks:
                                                                                                                ' non-empty, valid full path, valid end filename,
                                                                                                                ' and existence on disk. Only an item that passes
                                                                                                                ' all four leaves the flag alone; the first failing
                                                                                                                ' check marks the list corrupt and skips the
                                                                                                                ' remaining checks for that item.
                                                                                                                If Not ReceivedAttachmentsArrayList.Item(AttachmentArrayListItemCounter) = "" Then
                                                                                                                    'Check that the ReceivedAttachmentsArrayList Item file path is not corrupt.
                                                                                                                    If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(AttachmentArrayListItemCounter)) = True Then
                                                                                                                        'Check that the ReceivedAttachmentsArrayList Item file name is not corrupt.
                                                                                                                        If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(AttachmentArrayListItemCounter))) = True Then
                                                                                                                            'Check that the file exists.
                                                                                                                            If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(AttachmentArrayListItemCounter)) = True Then
                                                                                                                            Else
                                                                                                                                ' The path and filename are well formed, but
                                                                                                                                ' DoesFileExistAtFullServerFilePath reports no file
                                                                                                                                ' at that location, so the item fails.
                                                                                                                                AttachmentsArrayListCorrupt = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' GetEndFilenameFromCompleteFilePath extracts the
                                                                                                                            ' last segment of the path, and IsFilenameValid
                                                                                                                            ' rejected it even though the full path passed
                                                                                                                            ' IsFilePathValid.
                                                                                                                            AttachmentsArrayListCorrupt = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' IsFilePathValid rejected the whole path string, so
                                                                                                                        ' the filename and existence checks are not run for
                                                                                                                        ' this item.
                                                                                                                        AttachmentsArrayListCorrupt = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' An empty string entry is treated as a corrupt
                                                                                                                    ' attachment rather than being skipped.
                                                                                                                    AttachmentsArrayListCorrupt = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' A Nothing entry inside an existing list also
                                                                                                                ' counts as corrupt, which differs from a list that
                                                                                                                ' is itself Nothing.
                                                                                                                AttachmentsArrayListCorrupt = True
                                                                                                            End If
                                                                                                        Next
                                                                                                        'Check whether any of the attachments specified have caused errors and move on if possible.
                                                                                                        If AttachmentsArrayListCorrupt = True Then
                                                                                                            ' At least one item failed, so the username and
                                                                                                            ' password checks are never reached and the call
                                                                                                            ' returns False.
                                                                                                            AttachmentsPassedChecks = False
                                                                                                        Else
                                                                                                            ' Every listed file passed the path, name and
                                                                                                            ' existence checks. The attaching step further down
                                                                                                            ' runs the same checks again before adding each
                                                                                                            ' file.
                                                                                                            AttachmentsPassedChecks = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' This False is what stops the call at the
                                                                                                        ' AttachmentsPassedChecks test below, so the
                                                                                                        ' username and password are never examined for an
                                                                                                        ' empty list.
                                                                                                        AttachmentsPassedChecks = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' A list that is Nothing means the message has no
                                                                                                    ' attachments, which counts as passing. The
                                                                                                    ' attaching step later treats Nothing the same way
                                                                                                    ' and sets AttachmentsAllAdded to True.
                                                                                                    AttachmentsPassedChecks = True
                                                                                                End If
                                                                                                'Check whether any of the attachments specified have caused errors and move on if possible.
                                                                                                If AttachmentsPassedChecks = True Then
                                                                                                    'Check that the ReceivedUsername variable is not corrupt.
                                                                                                    If Not ReceivedUsername = Nothing Then
                                                                                                        ' The username must be non-empty before the
                                                                                                        ' whitespace scan on the next line, since calling
                                                                                                        ' IndexOf on Nothing would throw.
                                                                                                        If Not ReceivedUsername = "" Then
                                                                                                            ' A space, tab, carriage return or line feed
                                                                                                            ' anywhere in the username rejects it. For example,
                                                                                                            ' "ab cd" and a name ending in a line break both
                                                                                                            ' fail, while "ab.cd" passes; no other characters
                                                                                                            ' are inspected.
                                                                                                            If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then
                                                                                                                'Check that the ReceivedPassword variable is not corrupt.
                                                                                                                If Not ReceivedPassword = Nothing Then
                                                                                                                    ' The password only has to be non-empty. Its content
                                                                                                                    ' is not inspected, and it is stored unchanged in
                                                                                                                    ' the CDO sendpassword field.
                                                                                                                    If Not ReceivedPassword = "" Then
                                                                                                                        ' From here on, any exception raised while building
                                                                                                                        ' the message, such as adding headers or CDO fields,
                                                                                                                        ' reaches the outer handler and turns into False
                                                                                                                        ' without setting GlobalServerResponseString. The
                                                                                                                        ' message is built in this order: To and From,
                                                                                                                        ' Reply-To and X-Mailer headers, subject, text
                                                                                                                        ' format, priority, a body padded with two line
                                                                                                                        ' breaks on each side, the smtpauthenticate field
                                                                                                                        ' set to "1" with the username and password fields,
                                                                                                                        ' and then attachments.
                                                                                                                        Try
                                                                                                                            'Set variables.
                                                                                                                            Dim EmailMessage As New System.Web.Mail.MailMessage

                                                                                                                            'Set the Email To field.
                                                                                                                            If Not ReceivedToDisplayName = "" Then
                                                                                                                                'Name and email address.
                                                                                                                                EmailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                'Email address only.
                                                                                                                                EmailMessage.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            'Set the Email From field.
                                                                                                                            If Not ReceivedFromDisplayName = "" Then
                                                                                                                                'Name and email address.
                                                                                                                                EmailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                'Email address only.
                                                                                                                                EmailMessage.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            'Set the Email Reply-To field (only if it has been specified).
                                                                                                                            If Not ReceivedReplyToEmailAddress = "" Then
                                                                                                                                ' The Reply-To header is written only when its
                                                                                                                                ' address is non-empty, and the display name is used
                                                                                                                                ' only inside that case. With a name it reads "Name
                                                                                                                                ' <address>", matching how To and From are formed.
                                                                                                                                If Not ReceivedReplyToDisplayName = "" Then
                                                                                                                                    'Name and email address.
                                                                                                                                    EmailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    'Email address only.
                                                                                                                                    EmailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                            'Add the X-Mailer Email field.
                                                                                                                            EmailMessage.Headers.Add("X-Mailer", "Command Line SMTP - www.mailer.example")

                                                                                                                            'Set the Email Subject field.
                                                                                                                            If Not ReceivedMessageSubject = "" Then
                                                                                                                                ' An empty subject leaves the Subject property
                                                                                                                                ' untouched instead of assigning an empty string.
                                                                                                                                EmailMessage.Subject = ReceivedMessageSubject
                                                                                                                            End If

                                                                                                                            'Set the Email Body format.
                                                                                                                            EmailMessage.BodyFormat = Web.Mail.MailFormat.Text

                                                                                                                            'Set the Email Importance field.
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                ' Maps the normalised importance word to
                                                                                                                                ' MailPriority. This uses the same Trim.ToLower form
                                                                                                                                ' as the validation step, so " LOW" reaches this
                                                                                                                                ' branch.
                                                                                                                                EmailMessage.Priority = Web.Mail.MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                ' Normal is set explicitly here, as well as in the
                                                                                                                                ' fallback branch below.
                                                                                                                                EmailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                ' Any casing of "high", such as "HIGH", ends up
                                                                                                                                ' here.
                                                                                                                                EmailMessage.Priority = Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                ' This is the fallback for a string that matches
                                                                                                                                ' none of the three words. It gives Normal priority
                                                                                                                                ' rather than failing the call.
                                                                                                                                EmailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                                            End If

                                                                                                                            'Set the Email Body field.
                                                                                                                            EmailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                                            'Specify that the server requires authentication.
                                                                                                                            EmailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")

                                                                                                                            'Specify the username used by the server when authenticating.
                                                                                                                            EmailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)

                                                                                                                            'Specify the password used by the server when authenticating.
                                                                                                                            EmailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                                            'Set the Email Attachments fields (only if they has been specified).
                                                                                                                            Dim AttachmentsAllAdded As Boolean = False
                                                                                                                            ' The attaching pass repeats the same per-item
                                                                                                                            ' checks as the validation pass instead of relying
                                                                                                                            ' on its result. A file removed between the two
                                                                                                                            ' passes is therefore caught here and blocks the
                                                                                                                            ' send.
                                                                                                                            If Not ReceivedAttachmentsArrayList Is Nothing Then
                                                                                                                                ' A list that exists but has Count 0 sets
                                                                                                                                ' AttachmentsAllAdded to False below, consistent
                                                                                                                                ' with the earlier rule that an empty list is a
                                                                                                                                ' failure.
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                                                    'Declare variables.
                                                                                                                                    Dim LoopCounter As Integer = Nothing
                                                                                                                                    ' This is the index for the attaching pass; the For
                                                                                                                                    ' loop walks it over every item from 0 to Count - 1.
                                                                                                                                    LoopCounter = 0
                                                                                                                                    ' This is a sticky flag for the attaching pass. It
                                                                                                                                    ' is set True by any failed check or by an exception
                                                                                                                                    ' while attaching, and it is never cleared inside
                                                                                                                                    ' the loop.
                                                                                                                                    Dim ErrorEncountered As Boolean = Nothing
                                                                                                                                    ' The flag starts False. The loop continues after a
                                                                                                                                    ' failure, so every good file is still added to
                                                                                                                                    ' EmailMessage even when the email will not be sent.
                                                                                                                                    ErrorEncountered = False
                                                                                                                                    'Cycle through all AttachmentsArrayList items and attach them to the email.
                                                                                                                                    For LoopCounter = 0 To ReceivedAttachmentsArrayList.Count - 1 Step 1
                                                                                                                                        'Check that the ReceivedAttachmentsArrayList item is not corrupt.
                                                                                                                                        If Not ReceivedAttachmentsArrayList.Item(LoopCounter) = Nothing Then
                                                                                                                                            ' These are the same ordered checks as the
                                                                                                                                            ' validation loop: non-empty, valid path, valid end
                                                                                                                                            ' filename, and file exists. Only after all four
                                                                                                                                            ' pass is the file attached.
                                                                                                                                            If Not ReceivedAttachmentsArrayList.Item(LoopCounter) = "" Then
                                                                                                                                                'Check that the ReceivedAttachmentsArrayList Item file path is not corrupt.
                                                                                                                                                If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(LoopCounter)) = True Then
                                                                                                                                                    'Check that the ReceivedAttachmentsArrayList Item file name is not corrupt.
                                                                                                                                                    If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(LoopCounter))) = True Then
                                                                                                                                                        'Check that the file exists.
                                                                                                                                                        If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(LoopCounter)) = True Then
                                                                                                                                                            'Add attachment.
                                                                                                                                                            Try
                                                                                                                                                                ' A MailAttachment is built from the path exactly as
                                                                                                                                                                ' given. An exception from creating or adding it is
                                                                                                                                                                ' caught for that item alone, so the remaining items
                                                                                                                                                                ' are still processed.
                                                                                                                                                                EmailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList.Item(LoopCounter)))
                                                                                                                                                            Catch ex As Exception
                                                                                                                                                                ' A file that passed every check but still could not
                                                                                                                                                                ' be attached blocks the send, because this flag
                                                                                                                                                                ' makes AttachmentsAllAdded False.
                                                                                                                                                                ErrorEncountered = True
                                                                                                                                                            End Try
                                                                                                                                                        Else
                                                                                                                                                            ' The file was missing at attach time, even if it
                                                                                                                                                            ' existed during the validation pass.
                                                                                                                                                            ErrorEncountered = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        ' The end filename failed IsFilenameValid in this
                                                                                                                                                        ' pass.
                                                                                                                                                        ErrorEncountered = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' The full path failed IsFilePathValid in this pass.
                                                                                                                                                    ErrorEncountered = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' An empty string item stops the send here as well.
                                                                                                                                                ErrorEncountered = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' A Nothing item stops the send here as well.
                                                                                                                                            ErrorEncountered = True
                                                                                                                                        End If
                                                                                                                                    Next
                                                                                                                                    'Check whether any attachments specified have caused errors and move on if possible.
                                                                                                                                    If ErrorEncountered = True Then
                                                                                                                                        ' One or more attachments failed, so Send is never
                                                                                                                                        ' called and the call returns False.
                                                                                                                                        ' GlobalServerResponseString is left unchanged in
                                                                                                                                        ' this case.
                                                                                                                                        AttachmentsAllAdded = False
                                                                                                                                    Else
                                                                                                                                        ' Every item was attached, or the list was Nothing,
                                                                                                                                        ' so the message may go on to the send step.
                                                                                                                                        AttachmentsAllAdded = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    'The attachments list is empty.
                                                                                                                                    AttachmentsAllAdded = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                'No attachments specified.
                                                                                                                                AttachmentsAllAdded = True
                                                                                                                            End If
                                                                                                                            'Check whether any attachments specified have caused errors and move on if possible.
                                                                                                                            If AttachmentsAllAdded = True Then
                                                                                                                                'Send the email.
                                                                                                                                Try
                                                                                                                                    'Check whether a non-standard SMTP port number has been specified.
                                                                                                                                    If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                                                                                                                                        ' Only the port values 26, 443, 465, 587 and 2525
                                                                                                                                        ' are written to the CDO smtpserverport field. Any
                                                                                                                                        ' other number, such as 25, adds no field and leaves
                                                                                                                                        ' CDO's default port in use. The test compares the
                                                                                                                                        ' ToString.ToLower text, so a value of 587 stores
                                                                                                                                        ' the string "587".
                                                                                                                                        EmailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                                    End If
                                                                                                                                    'Specify the SMTP server to send the email with.
                                                                                                                                    System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                                    ' SmtpServer is a Shared property of SmtpMail, so it
                                                                                                                                    ' is process-wide and has to be set before Send.
                                                                                                                                    ' Send then uses it together with the CDO fields on
                                                                                                                                    ' the message, and any exception from either line
                                                                                                                                    ' lands in the handler below.
                                                                                                                                    System.Web.Mail.SmtpMail.Send(EmailMessage)
                                                                                                                                    'Return a success signal.
                                                                                                                                    ReturnValue = True
                                                                                                                                Catch ex2 As Exception
                                                                                                                                    'Log the error message for outputting from the main program.
                                                                                                                                    If Not ex2.Message.ToString = Nothing Then
                                                                                                                                        ' Both an empty and a missing exception message
                                                                                                                                        ' produce the "no SMTP response" text; only a
                                                                                                                                        ' message that has content is echoed back.
                                                                                                                                        If Not ex2.Message.ToString = "" Then
                                                                                                                                            ' For example, an exception message "X" produces
                                                                                                                                            ' "Unable to send email.", a blank line, "The SMTP
                                                                                                                                            ' response was...", a blank line, then "X" followed
                                                                                                                                            ' by a trailing line break.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ex2.Message.ToString & vbCrLf
                                                                                                                                        Else
                                                                                                                                            ' This text is used when the exception message is an
                                                                                                                                            ' empty string, so the output still says the send
                                                                                                                                            ' failed.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        ' This is the same text as the empty-message branch,
                                                                                                                                        ' so the resulting string does not show which of the
                                                                                                                                        ' two tests failed.
                                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                    End If
                                                                                                                                    'Return a failure signal.
                                                                                                                                    ReturnValue = False
                                                                                                                                End Try
                                                                                                                            Else
                                                                                                                                'Return a failure signal.
                                                                                                                                ReturnValue = False
                                                                                                                            End If
                                                                                                                        Catch ex As Exception
                                                                                                                            'Return a failure signal.
                                                                                                                            ReturnValue = False
                                                                                                                        End Try
                                                                                                                    Else
                                                                                                                        'Return a failure signal.
                                                                                                                        ReturnValue = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    'Return a failure signal.
                                                                                                                    ReturnValue = False
                                                                                                                End If
                                                                                                            Else
                                                                                                                'Return a failure signal.
                                                                                                                ReturnValue = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            'Return a failure signal.
                                                                                                            ReturnValue = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        'Return a failure signal.
                                                                                                        ReturnValue = False
                                                                                                    End If
                                                                                                Else
                                                                                                    'Return a failure signal.
                                                                                                    ReturnValue = False
                                                                                                End If
                                                                                            Else
                                                                                                'Return a failure signal.
                                                                                                ReturnValue = False
                                                                                            End If
                                                                                        Else
                                                                                            'Return a failure signal.
                                                                                            ReturnValue = False
                                                                                        End If
                                                                                    Else
                                                                                        'Return a failure signal.
                                                                                        ReturnValue = False
                                                                                    End If
                                                                                Else
                                                                                    'Return a failure signal.
                                                                                    ReturnValue = False
                                                                                End If
                                                                            Else
                                                                                'Return a failure signal.
                                                                                ReturnValue = False
                                                                            End If
                                                                        Else
                                                                            'Return a failure signal.
                                                                            ReturnValue = False
                                                                        End If
                                                                    Else
                                                                        'Return a failure signal.
                                                                        ReturnValue = False
                                                                    End If
                                                                Else
                                                                    'Return a failure signal.
                                                                    ReturnValue = False
                                                                End If
                                                            Else
                                                                'Return a failure signal.
                                                                ReturnValue = False
                                                            End If
                                                        Else
                                                            'Return a failure signal.
                                                            ReturnValue = False
                                                        End If
                                                    Else
                                                        'Return a failure signal.
                                                        ReturnValue = False
                                                    End If
                                                Else
                                                    'Return a failure signal.
                                                    ReturnValue = False
                                                End If
                                            Else
                                                'Return a failure signal.
                                                ReturnValue = False
                                            End If
                                        Else
                                            'Return a failure signal.
                                            ReturnValue = False
                                        End If
                                    Else
                                        'Return a failure signal.
                                        ReturnValue = False
                                    End If
                                Else
                                    'Return a failure signal.
                                    ReturnValue = False
                                End If
                            Else
                                'Return a failure signal.
                                ReturnValue = False
                            End If
                        Else
                            'Return a failure signal.
                            ReturnValue = False
                        End If
                    Else
                        'Return a failure signal.
                        ReturnValue = False
                    End If
                Else
                    'Return a failure signal.
                    ReturnValue = False
                End If
            Else
                'Return a failure signal.
                ReturnValue = False
            End If
        Else
            'Return a failure signal.
            ReturnValue = False
        End If

        'Return success or failure.
        Return ReturnValue
    End Function
    'Code for function CLSMTPSendAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M ends here.
End Module
