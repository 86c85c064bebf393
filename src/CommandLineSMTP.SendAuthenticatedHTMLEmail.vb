' Checks every argument of an HTML email request and, only if all of them pass, builds a
' System.Web.Mail message that carries SMTP authentication fields and sends it through the given
' server. Control runs down one deep chain of nested checks. The first check that fails sets the
' result to False, and nothing is sent. Attachment paths are checked twice: once before the
' message is built, and again as each file is attached, so a file that fails either pass stops the
' send. The send reads the module-level GlobalCommandLineSMTPPortNumber and, when the send fails,
' writes the module-level GlobalServerResponseString, so a caller can read that text after a False
' result. Every other failure path leaves that text as it was.
Imports System.IO
Imports System.Web.Mail
Imports System.DirectoryServices
Imports System.Web.HttpUtility
Imports System.ServiceProcess
Imports System.Net.Sockets

Partial Module CommandLineSMTP

#Region "FUNCTION: CLSMTPSendAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M()"

    ''' <summary>
    ''' Returns True only after SmtpMail.Send completes without throwing, and False on every other
    ''' path. The to address, from address, body, importance, server, username and password must all
    ''' be non-empty. The display names, reply-to address and subject may be empty strings but must
    ''' not be Nothing, because the IsNot Nothing tests reject null before any other test runs. The
    ''' attachment list may be Nothing, which sends the mail with no attachments, but a list that
    ''' exists and has no items is rejected. GlobalLibraryDLL performs the checks on addresses,
    ''' names and file paths.
    ''' </summary>
    Private Function CLSMTPSendAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As System.Collections.ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        'Declare variables.

        'Declare and set the ReturnValue.
        Dim ReturnValue As Boolean = False

        'Check the "ToEmailAddress".
        If ReceivedToEmailAddress <> Nothing Then
            ' In Visual Basic, comparing a String with Nothing using <> treats Nothing as an empty
            ' string, so the line above already fails for both null and empty values. Together the
            ' two lines require a non-empty to address before its format is checked.
            If ReceivedToEmailAddress <> "" Then
                ' The address format rule is whatever GlobalLibraryDLL.IsEmailAddressValid
                ' applies. A False result here ends the chain, and the method returns False
                ' without contacting any server or setting GlobalServerResponseString.
                If GlobalLibraryDLL.IsEmailAddressValid(ReceivedToEmailAddress) = True Then

                    'Check the "ToDisplayName".
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' An empty display name is allowed, and it means the bare address is used
                        ' later when To is set. Or does not short-circuit, so
                        ' IsForenameSurnameValid is still called with the empty string, and its
                        ' result is then ignored for that case.
                        If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then

                            'Check the "FromEmailAddress".
                            If ReceivedFromEmailAddress <> Nothing Then
                                ' The to address follows the same null-and-empty rule as here: the
                                ' sender address is required and must pass the same format check.
                                If ReceivedFromEmailAddress <> "" Then
                                    ' A sender that fails the format check stops the method here,
                                    ' before its display name, the reply-to fields or anything
                                    ' further down are examined.
                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedFromEmailAddress) = True Then

                                        'Check the "FromDisplayName".
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            ' This follows the to display name rule: an empty name
                                            ' is accepted, and any other name must pass the
                                            ' forename/surname check in GlobalLibraryDLL.
                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then

                                                'Check the "ReplyToEmailAddress".
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    ' The reply-to address is optional. An empty string
                                                    ' passes and later means no Reply-To header is
                                                    ' added. A non-empty value must pass the same
                                                    ' address check as the to and from addresses, and
                                                    ' Nothing is rejected by the enclosing test.
                                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then

                                                        'Check the "ReplyToDisplayName".
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' An empty reply-to display name passes. A name
                                                            ' given without a reply-to address is still checked
                                                            ' here, but it never reaches the message, because
                                                            ' the Reply-To header is written only when the
                                                            ' address is non-empty.
                                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then

                                                                'Check the "MessageSubject".
                                                                If ReceivedMessageSubject IsNot Nothing Then

                                                                    'Check the "MessageBodyString".
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        ' The body must be non-empty. The subject only had
                                                                        ' to be non-null, so an empty subject is allowed but
                                                                        ' an empty body makes the method return False.
                                                                        If ReceivedMessageBodyString <> "" Then

                                                                            'Check the "Importance".
                                                                            If ReceivedImportance <> Nothing Then
                                                                                ' Importance must be present before it is
                                                                                ' normalised. The Trim and ToLower calls on the next
                                                                                ' line and in the priority mapping further down rely
                                                                                ' on these two tests having rejected Nothing and
                                                                                ' empty values.
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Matching ignores case and surrounding whitespace.
                                                                                    ' For example, " High " becomes "high" and passes,
                                                                                    ' while "urgent" fails and the method returns False.
                                                                                    ' The same normalisation is repeated when the
                                                                                    ' priority is set, so the accepted words here and in
                                                                                    ' that mapping must stay in step.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then

                                                                                        'Check the "ReceivedSMTPServerAddress".
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            ' The server address only has to be non-empty. Its
                                                                                            ' format and reachability are not checked here, so a
                                                                                            ' bad host shows up as an exception from
                                                                                            ' SmtpMail.Send and is reported through
                                                                                            ' GlobalServerResponseString.
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                'Check the "AttachmentsArrayList".
                                                                                                Dim AreAttachmentsOK As Boolean = False
                                                                                                ' Nothing means no attachments and is accepted: the
                                                                                                ' Else branch of this test sets AreAttachmentsOK to
                                                                                                ' True.
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    ' A list that exists but has no items is treated
                                                                                                    ' differently from Nothing. It leaves
                                                                                                    ' AreAttachmentsOK False, and the method returns
                                                                                                    ' False without building a message.
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                        'Declare variables.
                                                                                                        Dim ArrayCounter As Integer = 0
                                                                                                        ' Failures are collected across the whole list
                                                                                                        ' instead of leaving the loop early. Every item is
                                                                                                        ' examined, and one bad item is enough to fail the
                                                                                                        ' whole set.
                                                                                                        Dim AreAttachmentsInvalid As Boolean = False

                                                                                                        'Loop through the ArrayList.
                                                                                                        For ArrayCounter = 0 To ReceivedAttachmentsArrayList.Count - 1

                                                                                                            'Check if the item loaded from the ArrayList is valid.
                                                                                                            If ReceivedAttachmentsArrayList.Item(ArrayCounter) <> Nothing Then
                                                                                                                ' Each item must be non-null and non-empty. The item
                                                                                                                ' comes out of the ArrayList as an Object and is
                                                                                                                ' passed straight to the GlobalLibraryDLL path
                                                                                                                ' checks, so the list is expected to hold complete
                                                                                                                ' file path strings.
                                                                                                                If ReceivedAttachmentsArrayList.Item(ArrayCounter) <> "" Then

                                                                                                                    'Check the file path part of the item loaded from the ArrayList is valid.
                                                                                                                    If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(ArrayCounter)) = True Then

                                                                                                                        'Check the last file part of the complete file path is valid.
                                                                                                                        If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(ArrayCounter))) = True Then

                                                                                                                            'Check the file on the complete file path exists.
                                                                                                                            If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(ArrayCounter)) = True Then

                                                                                                                                'BOF: Do nothing.     EOF: Do nothing.

                                                                                                                            Else
                                                                                                                                ' The path and filename looked well-formed, but
                                                                                                                                ' DoesFileExistAtFullServerFilePath found no file
                                                                                                                                ' there. A missing file fails the whole attachment
                                                                                                                                ' set.
                                                                                                                                AreAttachmentsInvalid = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' The last filename segment, as returned by
                                                                                                                            ' GetEndFilenameFromCompleteFilePath, failed
                                                                                                                            ' IsFilenameValid. The existence check is skipped
                                                                                                                            ' for this item.
                                                                                                                            AreAttachmentsInvalid = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' The full path failed IsFilePathValid, so the
                                                                                                                        ' filename and existence checks are never run for
                                                                                                                        ' this item.
                                                                                                                        AreAttachmentsInvalid = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' An empty string item marks the whole attachment
                                                                                                                    ' set as invalid.
                                                                                                                    AreAttachmentsInvalid = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' A null item marks the whole attachment set as
                                                                                                                ' invalid.
                                                                                                                AreAttachmentsInvalid = True
                                                                                                            End If
                                                                                                        Next

                                                                                                        'Check the "AreAttachmentsInvalid" flag.
                                                                                                        If AreAttachmentsInvalid = True Then
                                                                                                            ' At least one item failed, so no MailMessage is
                                                                                                            ' created and the method ends with False.
                                                                                                            ' GlobalServerResponseString is not touched on this
                                                                                                            ' path.
                                                                                                            AreAttachmentsOK = False
                                                                                                        Else
                                                                                                            ' Every item passed all three file checks in this
                                                                                                            ' first pass.
                                                                                                            AreAttachmentsOK = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' Reached only for a list that exists but has no
                                                                                                        ' items, so the method returns False.
                                                                                                        AreAttachmentsOK = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' No list was supplied, so the mail goes on to be
                                                                                                    ' built and sent without attachments.
                                                                                                    AreAttachmentsOK = True
                                                                                                End If
                                                                                                ' This first pass runs before any message object
                                                                                                ' exists, so a bad path fails before any mail is
                                                                                                ' partly built. The same checks run again when the
                                                                                                ' files are actually attached.
                                                                                                If AreAttachmentsOK = True Then

                                                                                                    'Check the "Username".
                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        ' A username is required because the
                                                                                                        ' smtpauthenticate field is always set to 1 further
                                                                                                        ' down. Both Nothing and empty fail here.
                                                                                                        If ReceivedUsername <> "" Then
                                                                                                            ' Rejects any username that contains a space, tab,
                                                                                                            ' carriage return or line feed. For example, "mail
                                                                                                            ' user" fails. And does not short-circuit in Visual
                                                                                                            ' Basic, so every IndexOf call runs whatever the
                                                                                                            ' earlier results were.
                                                                                                            If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then

                                                                                                                'Check the "Password".
                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    ' The password only has to be non-empty. Unlike the
                                                                                                                    ' username, it is not checked for whitespace or line
                                                                                                                    ' breaks, and it is passed unchanged to the
                                                                                                                    ' sendpassword field.
                                                                                                                    If ReceivedPassword <> "" Then

                                                                                                                        'Declare a Try statement.
                                                                                                                        Try

                                                                                                                            'Declare and instantiate a new MailMessage.
                                                                                                                            Dim MyMailMessage As New System.Web.Mail.MailMessage

                                                                                                                            'Set the "To" property.
                                                                                                                            If ReceivedToDisplayName <> "" Then
                                                                                                                                ' Builds the Name <address> form. For example, a
                                                                                                                                ' display name of Sales Desk and an address of x
                                                                                                                                ' give "Sales Desk <x>". Any exception thrown while
                                                                                                                                ' the message is being built is handled by the outer
                                                                                                                                ' Catch, which returns False without setting
                                                                                                                                ' GlobalServerResponseString.
                                                                                                                                MyMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                ' With an empty display name, only the bare address
                                                                                                                                ' is used.
                                                                                                                                MyMailMessage.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            'Set the "From" property.
                                                                                                                            If ReceivedFromDisplayName <> "" Then
                                                                                                                                ' Uses the same Name <address> form as the
                                                                                                                                ' recipient, with the display name already checked
                                                                                                                                ' by IsForenameSurnameValid.
                                                                                                                                MyMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                ' With an empty sender display name, only the bare
                                                                                                                                ' address is used.
                                                                                                                                MyMailMessage.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            'Set the "ReplyTo" property.
                                                                                                                            If ReceivedReplyToEmailAddress <> "" Then
                                                                                                                                ' The Reply-To header is written only when a
                                                                                                                                ' reply-to address was given. The display name
                                                                                                                                ' serves only as a prefix to that address.
                                                                                                                                If ReceivedReplyToDisplayName <> "" Then
                                                                                                                                    ' Reply-To is added as a raw header string, built in
                                                                                                                                    ' the same Name <address> form as To and From.
                                                                                                                                    MyMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    ' Without a reply-to display name, the header
                                                                                                                                    ' carries only the address.
                                                                                                                                    MyMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If


                                                                                                                            'Set the "XMailer".
                                                                                                                            MyMailMessage.Headers.Add("X-Mailer", "Command Line SMTP - www.mailer-tool.example")

                                                                                                                            'Set the "Subject".
                                                                                                                            If ReceivedMessageSubject <> "" Then
                                                                                                                                ' An empty subject leaves the MailMessage Subject at
                                                                                                                                ' its default instead of assigning an empty string.
                                                                                                                                MyMailMessage.Subject = ReceivedMessageSubject
                                                                                                                            End If

                                                                                                                            'Set the mail as HTML format.
                                                                                                                            MyMailMessage.BodyFormat = Web.Mail.MailFormat.Html

                                                                                                                            'Set the "Priority".
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                ' Uses the same Trim.ToLower normalisation as the
                                                                                                                                ' check earlier in the chain, so " LOW" maps to
                                                                                                                                ' MailPriority.Low.
                                                                                                                                MyMailMessage.Priority = MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                ' "normal" in any case, with or without surrounding
                                                                                                                                ' spaces, maps to MailPriority.Normal.
                                                                                                                                MyMailMessage.Priority = MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                ' "high" in any case, with or without surrounding
                                                                                                                                ' spaces, maps to MailPriority.High.
                                                                                                                                MyMailMessage.Priority = MailPriority.High
                                                                                                                            Else
                                                                                                                                ' This is the fallback priority for any text that
                                                                                                                                ' matches none of the three words.
                                                                                                                                MyMailMessage.Priority = MailPriority.Normal
                                                                                                                            End If

                                                                                                                            'Set the "Body" property.
                                                                                                                            MyMailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf


                                                                                                                            'Set the "AuthenticatedSMTP" flag.
                                                                                                                            MyMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")

                                                                                                                            'Set the "Username".
                                                                                                                            MyMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)

                                                                                                                            'Set the "Password".
                                                                                                                            MyMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                                            'Check and add any attachments to the mail.
                                                                                                                            Dim AreAttachmentsAddedToMailOK As Boolean = False
                                                                                                                            ' Second attachment pass. By this point the body is
                                                                                                                            ' wrapped in two leading and two trailing CRLF
                                                                                                                            ' pairs, and the CDO fields smtpauthenticate,
                                                                                                                            ' sendusername and sendpassword are set. Each path
                                                                                                                            ' is checked again and then attached, so a file
                                                                                                                            ' removed after the first pass fails here and the
                                                                                                                            ' mail is not sent without it.
                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                                ' A list that exists but is empty cannot get here,
                                                                                                                                ' because the first pass already returned False for
                                                                                                                                ' it. The Else below keeps the same rule.
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                                                    'Declare variables.
                                                                                                                                    Dim ArrayCounter As Integer = 0
                                                                                                                                    ' This flag is separate from the one in the first
                                                                                                                                    ' pass. It is set by any failed check or by an
                                                                                                                                    ' exception from the MailAttachment constructor or
                                                                                                                                    ' Attachments.Add.
                                                                                                                                    Dim AreAttachmentsInvalid As Boolean = False

                                                                                                                                    'Loop through the ArrayList.
                                                                                                                                    For ArrayCounter = 0 To ReceivedAttachmentsArrayList.Count - 1

                                                                                                                                        'Check if the item loaded from the ArrayList is valid.
                                                                                                                                        If ReceivedAttachmentsArrayList.Item(ArrayCounter) <> Nothing Then
                                                                                                                                            ' Runs the same null, empty, path, filename and
                                                                                                                                            ' existence checks as the first pass, in the same
                                                                                                                                            ' order.
                                                                                                                                            If ReceivedAttachmentsArrayList.Item(ArrayCounter) <> "" Then

                                                                                                                                                'Check the file path part of the item loaded from the ArrayList is valid.
                                                                                                                                                If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(ArrayCounter)) = True Then

                                                                                                                                                    'Check the last file part of the complete file path is valid.
                                                                                                                                                    If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(ArrayCounter))) = True Then

                                                                                                                                                        'Check the file on the complete file path exists.
                                                                                                                                                        If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(ArrayCounter)) = True Then

                                                                                                                                                            'Add the attachment to the MailMessage and declare a Try/Catch statement.
                                                                                                                                                            Try
                                                                                                                                                                ' A failure here is caught for each item, so the
                                                                                                                                                                ' loop still tries the remaining paths. Attachments
                                                                                                                                                                ' added before the failure stay on the message
                                                                                                                                                                ' object, but that message is never sent once the
                                                                                                                                                                ' flag is set.
                                                                                                                                                                MyMailMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList.Item(ArrayCounter)))
                                                                                                                                                            Catch ex As Exception

                                                                                                                                                                'Set the "AreAttachmentsInvalid" flag.
                                                                                                                                                                AreAttachmentsInvalid = True

                                                                                                                                                            End Try
                                                                                                                                                        Else
                                                                                                                                                            ' The file was not found at its path in this second
                                                                                                                                                            ' pass, even though it was found in the first pass.
                                                                                                                                                            AreAttachmentsInvalid = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        ' The filename segment failed IsFilenameValid in
                                                                                                                                                        ' this second pass.
                                                                                                                                                        AreAttachmentsInvalid = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' The full path failed IsFilePathValid in this
                                                                                                                                                    ' second pass.
                                                                                                                                                    AreAttachmentsInvalid = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' An empty string item fails the second pass.
                                                                                                                                                AreAttachmentsInvalid = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' A null item fails the second pass.
                                                                                                                                            AreAttachmentsInvalid = True
                                                                                                                                        End If
                                                                                                                                    Next

                                                                                                                                    'Check the "AreAttachmentsInvalid" flag.
                                                                                                                                    If AreAttachmentsInvalid = True Then
                                                                                                                                        ' Any attachment failure blocks the send. The method
                                                                                                                                        ' returns False, and GlobalServerResponseString is
                                                                                                                                        ' not set on this path.
                                                                                                                                        AreAttachmentsAddedToMailOK = False
                                                                                                                                    Else
                                                                                                                                        ' Every path was checked and attached without an
                                                                                                                                        ' exception, so the send may go ahead.
                                                                                                                                        AreAttachmentsAddedToMailOK = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    ' The same rule as the first pass: a list that
                                                                                                                                    ' exists but has no items prevents the send.
                                                                                                                                    AreAttachmentsAddedToMailOK = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' No list was supplied, so the message is sent with
                                                                                                                                ' no attachments.
                                                                                                                                AreAttachmentsAddedToMailOK = True
                                                                                                                            End If
                                                                                                                            ' Only a fully built message reaches the send. The
                                                                                                                            ' inner Try separates transport errors, which are
                                                                                                                            ' reported through GlobalServerResponseString, from
                                                                                                                            ' errors while building the message, which the outer
                                                                                                                            ' Catch turns into a plain False.
                                                                                                                            If AreAttachmentsAddedToMailOK = True Then

                                                                                                                                'Declare a Try/Catch statement and try to send the mail.
                                                                                                                                Try

                                                                                                                                    'Check if the port number is 26, or 443, or 465, or 587, or 2525.  If so, set the SMTP port number on the MailMessage.
                                                                                                                                    If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                                                                                                                                        ' The port is compared as text. A port value of 587
                                                                                                                                        ' becomes "587" and adds the smtpserverport field
                                                                                                                                        ' with that value, while 25 or any other value adds
                                                                                                                                        ' nothing and leaves the port to the mail
                                                                                                                                        ' component's default. SmtpMail.SmtpServer, set
                                                                                                                                        ' next, is a shared property, not a per-message one,
                                                                                                                                        ' so the server address applies to any send that
                                                                                                                                        ' runs after it is set.
                                                                                                                                        MyMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                                    End If

                                                                                                                                    'Set the SMTPServer address.
                                                                                                                                    SmtpMail.SmtpServer = ReceivedSMTPServerAddress

                                                                                                                                    'Send the MailMessage.
                                                                                                                                    SmtpMail.Send(MyMailMessage)

                                                                                                                                    'Set the "ReturnValue" to True.
                                                                                                                                    ReturnValue = True

                                                                                                                                Catch ex As Exception

                                                                                                                                    'Set the "GlobalServerResponseString".
                                                                                                                                    If ex.Message.ToString <> Nothing Then
                                                                                                                                        ' Chooses between two texts, depending on whether
                                                                                                                                        ' the exception message is empty. A null message is
                                                                                                                                        ' handled by the outer branch.
                                                                                                                                        If ex.Message.ToString <> "" Then
                                                                                                                                            ' Builds the text "Unable to send email.", a blank
                                                                                                                                            ' line, "The SMTP response was...", a blank line,
                                                                                                                                            ' then the exception message and a final line break.
                                                                                                                                            ' ReturnValue is then set to False.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ex.Message.ToString & vbCrLf
                                                                                                                                        Else
                                                                                                                                            ' When the exception message is empty, fixed text is
                                                                                                                                            ' used with no response section.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        ' The same fixed text is used when the message is
                                                                                                                                        ' null, so GlobalServerResponseString is non-empty
                                                                                                                                        ' after every failed send.
                                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                                    End If

                                                                                                                                    'Set the "ReturnValue" to False.
                                                                                                                                    ReturnValue = False

                                                                                                                                End Try
                                                                                                                            Else

                                                                                                                                'Set the "ReturnValue" to False.
                                                                                                                                ReturnValue = False

                                                                                                                            End If

                                                                                                                        Catch ex As Exception

                                                                                                                            'Set the "ReturnValue" to False.
                                                                                                                            ReturnValue = False

                                                                                                                        End Try

                                                                                                                    Else

                                                                                                                        'Set the "ReturnValue" to False.
                                                                                                                        ReturnValue = False

                                                                                                                    End If
                                                                                                                Else

                                                                                                                    'Set the "ReturnValue" to False.
                                                                                                                    ReturnValue = False

                                                                                                                End If
                                                                                                            Else

                                                                                                                'Set the "ReturnValue" to False.
                                                                                                                ReturnValue = False

                                                                                                            End If
                                                                                                        Else

                                                                                                            'Set the "ReturnValue" to False.
                                                                                                            ReturnValue = False

                                                                                                        End If
                                                                                                    Else

                                                                                                        'Set the "ReturnValue" to False.
                                                                                                        ReturnValue = False

                                                                                                    End If
                                                                                                Else

                                                                                                    'Set the "ReturnValue" to False.
                                                                                                    ReturnValue = False

                                                                                                End If
                                                                                            Else

                                                                                                'Set the "ReturnValue" to False.
                                                                                                ReturnValue = False

                                                                                            End If
                                                                                        Else

                                                                                            'Set the "ReturnValue" to False.
                                                                                            ReturnValue = False

                                                                                        End If
                                                                                    Else

                                                                                        'Set the "ReturnValue" to False.
                                                                                        ReturnValue = False

                                                                                    End If
                                                                                Else

                                                                                    'Set the "ReturnValue" to False.
                                                                                    ReturnValue = False

                                                                                End If
                                                                            Else

                                                                                'Set the "ReturnValue" to False.
                                                                                ReturnValue = False

                                                                            End If
                                                                        Else

                                                                            'Set the "ReturnValue" to False.
                                                                            ReturnValue = False

                                                                        End If
                                                                    Else

                                                                        'Set the "ReturnValue" to False.
                                                                        ReturnValue = False

                                                                    End If
                                                                Else

                                                                    'Set the "ReturnValue" to False.
                                                                    ReturnValue = False

                                                                End If
                                                            Else

                                                                'Set the "ReturnValue" to False.
                                                                ReturnValue = False

                                                            End If
                                                        Else

                                                            'Set the "ReturnValue" to False.
                                                            ReturnValue = False

                                                        End If
                                                    Else

                                                        'Set the "ReturnValue" to False.
                                                        ReturnValue = False

                                                    End If
                                                Else

                                                    'Set the "ReturnValue" to False.
                                                    ReturnValue = False

                                                End If
                                            Else

                                                'Set the "ReturnValue" to False.
                                                ReturnValue = False

                                            End If
                                        Else

                                            'Set the "ReturnValue" to False.
                                            ReturnValue = False

                                        End If
                                    Else

                                        'Set the "ReturnValue" to False.
                                        ReturnValue = False

                                    End If
                                Else

                                    'Set the "ReturnValue" to False.
                                    ReturnValue = False

                                End If
                            Else

                                'Set the "ReturnValue" to False.
                                ReturnValue = False

                            End If
                        Else

                            'Set the "ReturnValue" to False.
                            ReturnValue = False

                        End If
                    Else

                        'Set the "ReturnValue" to False.
                        ReturnValue = False

                    End If
                Else

                    'Set the "ReturnValue" to False.
                    ReturnValue = False

                End If
            Else

                'Set the "ReturnValue" to False.
                ReturnValue = False

            End If
        Else

            'Set the "ReturnValue" to False.
            ReturnValue = False

        End If

        'Return the function.
        Return ReturnValue

    End Function

#End Region

End Module
