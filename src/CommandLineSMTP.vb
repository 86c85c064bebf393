Imports System
Imports System.IO
Imports System.Collections
Imports System.Web
Imports System.Web.Mail
Imports System.Reflection
Imports System.ServiceProcess
Imports System.DirectoryServices

Partial Module CommandLineSMTP

    ' ************************************************************************************************
    ' Initialise global variables...
    ' ************************************************************************************************
    Private GlobalServerResponseString As String = ""
    ''' <summary>
    ''' This starts at 0, so the exit code means success unless something sets it. The usage text
    ''' documents 1 as failure and 0 as success.
    ''' </summary>
    Private GlobalErrorLevelReturnCode As Integer = 0
    ''' <summary>
    ''' This is the port used when no /port option is given. Only 26, 443, 465, 587 and 2525 change
    ''' what is sent; see the port step in the send function.
    ''' </summary>
    Private GlobalCommandLineSMTPPortNumber As Integer = 25

    ''' <summary>
    ''' The Integer returned from Main becomes the process exit code, which batch scripts read as
    ''' ERRORLEVEL.
    ''' </summary>
    <STAThread()>
    Public Function Main() As Integer

        ' ************************************************************************************************
        ' Send the email...
        ' ************************************************************************************************
        Call DoCommandLineSMTP()

        ' ************************************************************************************************
        ' Return the global error level return code...
        ' ************************************************************************************************
        Return GlobalErrorLevelReturnCode

    End Function

    ''' <summary>
    ''' The return value reflects only the event log write. The console line is written even when
    ''' logging fails, so False does not mean nothing was reported. Nothing or blank input writes
    ''' nowhere and returns False.
    ''' </summary>
    Private Function HandleCommandLineSMTPErrorMessage(ByVal ReceivedErrorMessage As String) As Boolean

        ' ************************************************************************************************
        ' Purpose:	  To handle the specified command line SMTP error message.
        '
        ' Accepts:  A received error message.
        '
        ' Returns:	True or false.  
        '
        ' Notes:	  An error message is written to the application event log (if possible) and the 
        '           console.
        ' ************************************************************************************************

        Dim ReturnValue As Boolean = False

        ' ************************************************************************************************
        ' Check the received error message is not Nothing or blank...
        ' ************************************************************************************************
        ' 
        ' No logging to the application event log for a Nothing or blank string...
        '
        If ReceivedErrorMessage <> Nothing Then
            ' VB string comparison treats Nothing as equal to "", so the outer test already turns
            ' away both Nothing and "". This inner test repeats that rule for the blank case, and
            ' both Else branches below give the same False result.
            If ReceivedErrorMessage <> "" Then

                ' ************************************************************************************************
                ' Write the error message to the event log...
                ' ************************************************************************************************
                If InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C(CompleteHTMLEncode(ReceivedErrorMessage), "Error", "Command Line SMTP") = True Then
                    ' Only the event log write decides the return value. The message is passed
                    ' through CompleteHTMLEncode first, and the console write below uses the same
                    ' encoded text, so both outputs show the same form of the message.
                    ReturnValue = True
                Else
                    ' A failed log write still falls through to the console write below, so the
                    ' user sees the message even when this function returns False.
                    ReturnValue = False
                End If

                ' ************************************************************************************************
                ' Write the error message to the console...
                ' ************************************************************************************************
                Console.Write(CompleteHTMLEncode(ReceivedErrorMessage) & vbCrLf)

            Else
                ' A blank message is neither logged nor printed.
                ReturnValue = False
            End If
        Else
            ' Nothing gets the same treatment as a blank message: nothing is logged or printed.
            ReturnValue = False
        End If

        ' The result is True only when the event log write succeeded. Callers that only need the
        ' text shown on screen can ignore it.
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Returns True only when a line was written. Nothing or blank input prints nothing.
    ''' </summary>
    Private Function HandleCommandLineSMTPGeneralMessage(ByVal ReceivedGeneralMessage As String) As Boolean

        ' ************************************************************************************************
        ' Purpose:	  To handle the specified command line SMTP general message.
        '
        ' Accepts:  A received general message.
        '
        ' Returns:	True or false.  
        '
        ' Notes:	  A general message is written to the console.
        ' ************************************************************************************************

        Dim ReturnValue As Boolean = False

        ' ************************************************************************************************
        ' Check the received general message is not Nothing or blank...
        ' ************************************************************************************************
        If ReceivedGeneralMessage <> Nothing Then
            ' As in the error handler, the Nothing test above already covers "", because VB
            ' compares a Nothing string as equal to "".
            If ReceivedGeneralMessage <> "" Then

                ' ************************************************************************************************
                ' Write the general message to the console...
                ' ************************************************************************************************
                Console.Write(CompleteHTMLEncode(ReceivedGeneralMessage) & vbCrLf)
                ' Success here means a line was written to the console. Unlike the error handler,
                ' nothing is sent to the event log.
                ReturnValue = True

            Else
                ' A blank message prints nothing and reports False.
                ReturnValue = False
            End If
        Else
            ' A Nothing message prints nothing and reports False, the same as a blank one.
            ReturnValue = False
        End If

        ' The Boolean only reports whether a line was printed. The text itself is not returned.
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Builds the whole help text as one string by appending pieces in order: the two mandatory
    ''' forms, the optional switches, a full example, the rules list, then the assembly version and
    ''' a footer. It has no inputs and no side effects, so the result depends only on the build
    ''' version and the current year.
    ''' </summary>
    Private Function GetUsageMessageString() As String

        ' ************************************************************************************************
        ' Purpose:	Retrieve the general usage message.
        '
        ' Accepts:  Nothing.
        ' 
        ' Returns:  The general usage message.  
        '
        ' Notes:	Nothing.
        ' ************************************************************************************************

        Dim ReturnValue As String = ""

        ' Doubled quotes inside the literal print as single quotes, so the user sees
        ' /subject:"Testing.".
        ReturnValue = ReturnValue & "CommandLineSMTP Usage..." & vbCrLf & vbCrLf & "CommandLineSMTP.exe /smtpserver:mail.mydomain.com /to:me@mydomain.com /from:me-again@mydomain.com /subject:""Testing."" /message:""This is a test message.""" & vbCrLf

        ' This separates the two mandatory forms, which differ only in how the body is given.
        ReturnValue = ReturnValue & vbCrLf & "Or..." & vbCrLf

        ' This second form swaps /message for /messagefile and a full path to a file holding the
        ' body. It ends without a CRLF because the next piece starts with its own line breaks.
        ReturnValue = ReturnValue & vbCrLf & "CommandLineSMTP.exe /smtpserver:mail.mydomain.com /to:me@mydomain.com /from:me-again@mydomain.com /subject:""Testing."" /messagefile:""C:\EmailBody.txt"""

        ' Three CRLFs here and before the later sections leave two blank lines between sections of
        ' the help text.
        ReturnValue = ReturnValue & vbCrLf & vbCrLf & vbCrLf & "Optional parameters..." & vbCrLf

        ' Each optional switch is one line that starts with a CRLF, so the list needs no trailing
        ' separator until the last entry.
        ReturnValue = ReturnValue & vbCrLf & "/username   (e.g. /username:user53@MyISP.com or /username:john.doe)"
        ' The rules section further down says /password must come with /username.
        ReturnValue = ReturnValue & vbCrLf & "/password   (e.g. /password:mysecurepassword)"
        ReturnValue = ReturnValue & vbCrLf & "/fromdisplayname   (e.g. /fromdisplayname:""John Doe"")"
        ' The send function in this module always sets the body format to plain text, whatever
        ' this switch says.
        ReturnValue = ReturnValue & vbCrLf & "/format   (e.g. /format:text or /format:html) - Text is default."
        ' A repeated switch is documented here. The send function takes attachments as an
        ' ArrayList, which can hold any number of paths.
        ReturnValue = ReturnValue & vbCrLf & "/attachment   (e.g. /attachment:""C:\Attachment.zip"") - Multiple attachments are supported."
        ' The six ports listed match the send function: 25 adds no port setting, and only 26, 443,
        ' 465, 587 and 2525 add one.
        ReturnValue = ReturnValue & vbCrLf & "/port   (e.g. /port:25) - Supported ports are 25, 26, 443, 465, 587, 2525. - 25 is default."
        ' The send function in this module applies no SSL or TLS setting, whatever value is given
        ' here.
        ReturnValue = ReturnValue & vbCrLf & "/usessl   (e.g. /usessl:yes or /usessl:no) - Supports both SSL and TLS. - No is default."
        ' This last option line ends with a CRLF, which closes the optional section before the
        ' next section's own breaks.
        ReturnValue = ReturnValue & vbCrLf & "/usentlm   (e.g. /usentlm:yes or /usentlm:no) - No is default." & vbCrLf

        ' This heading introduces the example that combines every switch.
        ReturnValue = ReturnValue & vbCrLf & vbCrLf & vbCrLf & "Full Example Including Optional Parameters With Multiple Attachments..." & vbCrLf

        ' The example shows two /attachment switches in a row, which is how several files are
        ' given.
        ReturnValue = ReturnValue & vbCrLf & "CommandLineSMTP.exe /smtpserver:mail.mydomain.com /to:me@mydomain.com /from:me-again@mydomain.com /subject:""Testing."" /messagefile:""C:\EmailBody.html"" /username:user53@MyISP.com /password:mysecurepassword /fromdisplayname:""John Doe"" /format:html /attachment:""C:\Report.xls"" /attachment:""C:\Report.pdf"" /port:25 /usessl:no /usentlm:no" & vbCrLf

        ' These rules are only printed for the user. This function builds text and enforces none
        ' of them.
        ReturnValue = ReturnValue & vbCrLf & vbCrLf & vbCrLf & "* Mandatory parameters must appear in the order specified." & vbCrLf & "* Optional parameters can appear in any order." & vbCrLf & "* If username is specified, password must be specified too." & vbCrLf & "* Full file paths must be specified." & vbCrLf & "* ERRORLEVEL is returned. 1 indicates failure, 0 indicates success."

        ' The version is read from the running assembly, so it follows the build with no edit
        ' here.
        ReturnValue = ReturnValue & vbCrLf & vbCrLf & vbCrLf & "CommandLineSMTP Version - " & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString.Trim
        ' The year is taken from the clock at run time.
        ReturnValue = ReturnValue & vbCrLf & vbCrLf & "(C) www.mailsender.example " & Now().Year.ToString & vbCrLf

        ' The text ends with a CRLF after the footer line, so a caller can print it as is.
        Return ReturnValue

    End Function

    ''' <summary>
    ''' Every argument is validated before any message is built. Any failed check returns False and
    ''' leaves GlobalServerResponseString unchanged. Of the globals, only the port is read here. No
    ''' credentials, SSL or NTLM settings are applied, and the body format is always plain text.
    ''' </summary>
    Private Function CLSMTPSendUnAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(
        ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String,
        ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String,
        ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String,
        ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String,
        ByVal ReceivedMessageBodyString As String,
        ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList) As Boolean

        ' ************************************************************************************************
        ' Purpose:	To send the specified unauthenticated plain text email.
        '
        ' Accepts:  The email address and optional display name to whom the email will be sent.
        '           The email address and optional display name from whom the email will be sent.
        '           The email address and optional display name to whom any replies should be sent.
        '           The subject of the message.
        '           The importance of the message.
        '           The message body.
        '           The address SMTP server to use to delivery the email message.
        '           The attachments to add to the email message.
        ' 
        ' Returns:	True or false.  
        '
        ' Notes:	Nothing.
        ' ************************************************************************************************

        Dim ReturnValue As Boolean = False

        ' ************************************************************************************************
        ' Check the received email addresses are not Nothing or blank...
        ' ************************************************************************************************
        If ReceivedToEmailAddress <> Nothing Then
            ' Because of the Nothing-as-"" rule in VB string comparison, the test above already
            ' rejects "", so this inner test repeats it.
            If ReceivedToEmailAddress <> "" Then
                ' The To address must pass IsEmailAddressValid. A failure here leads to the
                ' matching Else near the end of the function, which returns False.
                If IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    ' Display names are tested with IsNot Nothing, which is a reference check. The
                    ' "<>" tests on the addresses treat Nothing like "". So an absent display name
                    ' must be passed as ""; Nothing rejects the whole email.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' An empty display name skips IsForenameSurnameValid and is accepted.
                        If IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                            ' The From address goes through the same three checks as the To
                            ' address: not Nothing, not blank, and IsEmailAddressValid.
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    ' The From address must also be well formed. Any failure
                                    ' returns False with no message and no console output from
                                    ' this function.
                                    If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            ' VB's Or evaluates both sides, so
                                            ' IsForenameSurnameValid is still called with "" when
                                            ' the display name is empty. The email passes because
                                            ' of the second operand.
                                            If IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                                ' The reply-to address may be "" to leave out the
                                                ' Reply-To header, but Nothing fails validation.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    ' The reply-to address is optional. An empty string
                                                    ' passes and adds no Reply-To header later. Because
                                                    ' Or is not short-circuit, IsEmailAddressValid is
                                                    ' still called with "".
                                                    If IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' This is the last display-name check. After it, the
                                                            ' To, From and Reply-To inputs are all known to be
                                                            ' usable when the headers are built.
                                                            If IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then

                                                                ' ************************************************************************************************
                                                                ' Check message subject is not Nothing...
                                                                ' ************************************************************************************************
                                                                If ReceivedMessageSubject IsNot Nothing Then

                                                                    ' ************************************************************************************************
                                                                    ' Check message body string is not Nothing or blank...
                                                                    ' ************************************************************************************************
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        ' The body must have text, unlike the subject, which
                                                                        ' may be "". An empty body returns False and no
                                                                        ' email is sent.
                                                                        If ReceivedMessageBodyString <> "" Then

                                                                            ' ************************************************************************************************
                                                                            ' Check importance is not Nothing or blank...
                                                                            ' ************************************************************************************************
                                                                            If ReceivedImportance <> Nothing Then
                                                                                ' A blank importance is rejected before the word
                                                                                ' match, so callers must always pass low, normal or
                                                                                ' high.
                                                                                If ReceivedImportance <> "" Then

                                                                                    ' Importance is matched after trimming and
                                                                                    ' lowercasing, so " HIGH " is accepted. Any other
                                                                                    ' word rejects the email rather than falling back to
                                                                                    ' normal.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then

                                                                                        ' ************************************************************************************************
                                                                                        ' Check the received SMTP server address is not Nothing or blank...
                                                                                        ' ************************************************************************************************
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            ' The server address is only checked for being
                                                                                            ' present. Any non-empty string is handed to
                                                                                            ' SmtpMail.SmtpServer, and a bad host only shows up
                                                                                            ' as an exception at send time.
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                ' ************************************************************************************************
                                                                                                ' If there is a user attachments ArrayList object, check all the user attachments 
                                                                                                ' filenames and paths are valid and the corresponding files exist...
                                                                                                ' ************************************************************************************************
                                                                                                Dim BooleanUseConstructedMailMessage As Boolean = False

                                                                                                ' A Nothing list means no attachments and lets the
                                                                                                ' send go ahead. A list with zero entries stops it
                                                                                                ' (see the Else branch below), so callers with no
                                                                                                ' attachments must pass Nothing, not an empty list.
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then

                                                                                                    ' A list with zero entries leads to the Else below,
                                                                                                    ' which blocks the send.
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                        ' The loop below sets this counter again, so this
                                                                                                        ' start value has no effect.
                                                                                                        Dim CounterInteger As Integer = 0
                                                                                                        ' This flag is set True when any
                                                                                                        ' entry fails a check, and True blocks the send.
                                                                                                        ' Every entry is checked because the loop does not
                                                                                                        ' stop at the first failure.
                                                                                                        Dim BooleanAttachmentsFailed As Boolean = False

                                                                                                        ' The indexes run from 0 to Count - 1. For example,
                                                                                                        ' 3 attachments are checked as items 0, 1 and 2.
                                                                                                        For CounterInteger = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            ' ArrayList items are typed Object, so this
                                                                                                            ' comparison and the String-taking helper calls
                                                                                                            ' below depend on implicit late-bound conversion.
                                                                                                            If ReceivedAttachmentsArrayList.Item(CounterInteger) <> Nothing Then
                                                                                                                If ReceivedAttachmentsArrayList.Item(CounterInteger) <> "" Then
                                                                                                                    ' The whole path is checked first. The file name
                                                                                                                    ' part is then checked separately with
                                                                                                                    ' IsFilenameValid.
                                                                                                                    If IsFilePathValid(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then
                                                                                                                        ' The file name part is validated separately from
                                                                                                                        ' the whole path, so a path can pass IsFilePathValid
                                                                                                                        ' and still be rejected here.
                                                                                                                        If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger))) = True Then
                                                                                                                            ' The empty Then branch means an entry that passes
                                                                                                                            ' every check leaves the flag as it was. Only
                                                                                                                            ' failures touch it.
                                                                                                                            If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then

                                                                                                                            Else
                                                                                                                                ' The path and file name passed their checks, but no
                                                                                                                                ' file was found at that path.
                                                                                                                                BooleanAttachmentsFailed = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' The path passed its check, but the file name at
                                                                                                                            ' its end did not.
                                                                                                                            BooleanAttachmentsFailed = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' The full path failed IsFilePathValid.
                                                                                                                        BooleanAttachmentsFailed = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' A blank entry counts as a failed attachment, not
                                                                                                                    ' as one to skip.
                                                                                                                    BooleanAttachmentsFailed = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' A Nothing entry in the list also fails the whole
                                                                                                                ' set.
                                                                                                                BooleanAttachmentsFailed = True
                                                                                                            End If
                                                                                                        Next

                                                                                                        ' One failed entry blocks the whole email. No entry
                                                                                                        ' is skipped so that the rest can still be sent.
                                                                                                        If BooleanAttachmentsFailed = True Then
                                                                                                            ' For example, with entries "C:\a.txt" and
                                                                                                            ' "C:\missing.txt", the second one sets the flag and
                                                                                                            ' nothing is sent, even though the first one is
                                                                                                            ' valid.
                                                                                                            BooleanUseConstructedMailMessage = False
                                                                                                        Else
                                                                                                            ' Every entry passed, so building the message can
                                                                                                            ' begin.
                                                                                                            BooleanUseConstructedMailMessage = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' An empty, non-Nothing list reaches this branch and
                                                                                                        ' returns False through the Else at the end of this
                                                                                                        ' block.
                                                                                                        BooleanUseConstructedMailMessage = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' With no list at all, the email is sent without
                                                                                                    ' attachments.
                                                                                                    BooleanUseConstructedMailMessage = True
                                                                                                End If

                                                                                                ' This flag holds the result of the first attachment
                                                                                                ' pass. False skips message building and returns
                                                                                                ' False with GlobalServerResponseString unchanged.
                                                                                                If BooleanUseConstructedMailMessage = True Then

                                                                                                    ' This outer Try covers building the message. Its
                                                                                                    ' Catch only returns False. Unlike the send Catch
                                                                                                    ' further down, it writes no server response text.
                                                                                                    Try

                                                                                                        ' ************************************************************************************************
                                                                                                        ' Set...
                                                                                                        ' * The to address.
                                                                                                        ' * The from address.
                                                                                                        ' * The reply to address, if one is specified.
                                                                                                        ' * The mailer name of the sending computer. - This header is added to help spam filtering systems.
                                                                                                        ' ************************************************************************************************
                                                                                                        Dim ObjectMailMessage As New Web.Mail.MailMessage
                                                                                                        ' Display names were already checked to be
                                                                                                        ' non-Nothing, so testing against "" here picks the
                                                                                                        ' format safely.
                                                                                                        If ReceivedToDisplayName <> "" Then
                                                                                                            ObjectMailMessage.To = ReceivedToDisplayName & " " & "<" & ReceivedToEmailAddress & ">"
                                                                                                        Else
                                                                                                            ObjectMailMessage.To = ReceivedToEmailAddress
                                                                                                        End If
                                                                                                        ' The From header uses the same two formats as the
                                                                                                        ' To header.
                                                                                                        If ReceivedFromDisplayName <> "" Then
                                                                                                            ObjectMailMessage.From = ReceivedFromDisplayName & " " & "<" & ReceivedFromEmailAddress & ">"
                                                                                                        Else
                                                                                                            ObjectMailMessage.From = ReceivedFromEmailAddress
                                                                                                        End If
                                                                                                        ' An empty reply-to address, which validation
                                                                                                        ' allowed, means no Reply-To header is added at all.
                                                                                                        If ReceivedReplyToEmailAddress <> "" Then
                                                                                                            ' A reply-to display name is used only when a
                                                                                                            ' reply-to address was given. A name with an empty
                                                                                                            ' address has no effect.
                                                                                                            If ReceivedReplyToDisplayName <> "" Then
                                                                                                                ' System.Web.Mail.MailMessage has no reply-to
                                                                                                                ' property, so the address is added as a raw header.
                                                                                                                ObjectMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " " & "<" & ReceivedReplyToEmailAddress & ">")
                                                                                                            Else
                                                                                                                ' With no display name, the header holds just the
                                                                                                                ' address.
                                                                                                                ObjectMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                            End If
                                                                                                        End If
                                                                                                        ' This header is added to every message with a fixed
                                                                                                        ' value. No caller input changes it.
                                                                                                        ObjectMailMessage.Headers.Add("X-Mailer", "Command Line SMTP - www.mailsender.example")

                                                                                                        ' ************************************************************************************************
                                                                                                        ' Set the subject of the message...
                                                                                                        ' ************************************************************************************************
                                                                                                        If ReceivedMessageSubject <> "" Then
                                                                                                            ' An empty subject leaves the Subject property as it
                                                                                                            ' is, so the message goes out without a subject set
                                                                                                            ' by this code.
                                                                                                            ObjectMailMessage.Subject = ReceivedMessageSubject
                                                                                                        End If

                                                                                                        ' ************************************************************************************************
                                                                                                        ' Set the format of the message body to plain text...
                                                                                                        ' ************************************************************************************************
                                                                                                        ObjectMailMessage.BodyFormat = Web.Mail.MailFormat.Text

                                                                                                        ' ************************************************************************************************
                                                                                                        ' Set the importance of the message...
                                                                                                        ' ************************************************************************************************
                                                                                                        If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                            ' The earlier check only lets through low, normal
                                                                                                            ' and high after trimming and lowercasing, so each
                                                                                                            ' accepted value matches one of these branches. For
                                                                                                            ' example, " High " maps to MailPriority.High.
                                                                                                            ObjectMailMessage.Priority = Web.Mail.MailPriority.Low
                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                            ObjectMailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                            ObjectMailMessage.Priority = Web.Mail.MailPriority.High
                                                                                                        Else
                                                                                                            ObjectMailMessage.Priority = Web.Mail.MailPriority.Normal
                                                                                                        End If

                                                                                                        ' ************************************************************************************************
                                                                                                        ' Set the message body string...
                                                                                                        ' ************************************************************************************************
                                                                                                        ObjectMailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                        ' ************************************************************************************************
                                                                                                        ' If there is a user attachments ArrayList object, add all the user attachments to the  
                                                                                                        ' message as attachements if the corresponding files physically exist on the   
                                                                                                        ' server and all the paths and filenames are valid...
                                                                                                        ' ************************************************************************************************
                                                                                                        Dim BooleanSendConstructedMailMessage As Boolean = False

                                                                                                        ' The body set just above is wrapped in two CRLF
                                                                                                        ' pairs on each side. For example, "Hi" becomes CRLF
                                                                                                        ' CRLF Hi CRLF CRLF. The attachment pass below uses
                                                                                                        ' the same Nothing-list rule as the first pass.
                                                                                                        If ReceivedAttachmentsArrayList IsNot Nothing Then

                                                                                                            ' An empty list leads to the Else below, which
                                                                                                            ' blocks the send. This matches the first pass.
                                                                                                            If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                                ' The loop below sets this counter again.
                                                                                                                Dim CounterInteger As Integer = 0
                                                                                                                ' This has the same meaning as in the first
                                                                                                                ' pass: True means at least one attachment could not
                                                                                                                ' be added.
                                                                                                                Dim BooleanAttachmentsFailed As Boolean = False

                                                                                                                ' The checks are repeated because the files are only
                                                                                                                ' opened here. A file removed since the first pass,
                                                                                                                ' or a MailAttachment constructor that throws, sets
                                                                                                                ' the failure flag and stops the send, so nothing is
                                                                                                                ' sent with a partial set of attachments.
                                                                                                                For CounterInteger = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                    ' Each check is the same as in the first pass. The
                                                                                                                    ' only new step is adding the attachment to the
                                                                                                                    ' message.
                                                                                                                    If ReceivedAttachmentsArrayList.Item(CounterInteger) <> Nothing Then
                                                                                                                        If ReceivedAttachmentsArrayList.Item(CounterInteger) <> "" Then
                                                                                                                            If IsFilePathValid(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then
                                                                                                                                If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger))) = True Then
                                                                                                                                    ' A file that existed during the first pass but is
                                                                                                                                    ' gone now fails here and blocks the send.
                                                                                                                                    If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(CounterInteger)) = True Then
                                                                                                                                        ' The inner Try makes a failure on one attachment
                                                                                                                                        ' set the flag instead of falling to the outer
                                                                                                                                        ' Catch. This way the result follows the same flag
                                                                                                                                        ' path as the other checks.
                                                                                                                                        Try
                                                                                                                                            ' The attachment is built from the full path string.
                                                                                                                                            ' Attachments are added in list order, so the
                                                                                                                                            ' message carries them in the order the caller gave.
                                                                                                                                            ObjectMailMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList.Item(CounterInteger)))
                                                                                                                                        Catch ObjectException As Exception
                                                                                                                                            ' The exception is dropped. Only the flag records
                                                                                                                                            ' that this attachment could not be added.
                                                                                                                                            BooleanAttachmentsFailed = True
                                                                                                                                        End Try
                                                                                                                                    Else
                                                                                                                                        ' This file was present during the first pass but is
                                                                                                                                        ' missing now.
                                                                                                                                        BooleanAttachmentsFailed = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    ' The file name check failed in this pass.
                                                                                                                                    BooleanAttachmentsFailed = True
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' The full path check failed in this pass.
                                                                                                                                BooleanAttachmentsFailed = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' A blank entry fails here too.
                                                                                                                            BooleanAttachmentsFailed = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' A Nothing entry fails here too.
                                                                                                                        BooleanAttachmentsFailed = True
                                                                                                                    End If
                                                                                                                Next

                                                                                                                ' Any failed attachment, even after others were
                                                                                                                ' added, stops the send. The partly built message is
                                                                                                                ' then abandoned.
                                                                                                                If BooleanAttachmentsFailed = True Then
                                                                                                                    ' The function returns False through the Else after
                                                                                                                    ' the send block, with no server response text set.
                                                                                                                    BooleanSendConstructedMailMessage = False
                                                                                                                Else
                                                                                                                    ' Every attachment was added, so the message can be
                                                                                                                    ' sent.
                                                                                                                    BooleanSendConstructedMailMessage = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' An empty list gives the same result as in the
                                                                                                                ' first pass.
                                                                                                                BooleanSendConstructedMailMessage = False
                                                                                                            End If

                                                                                                        Else
                                                                                                            ' A Nothing list reaches the send with no
                                                                                                            ' attachments, which matches the first pass.
                                                                                                            BooleanSendConstructedMailMessage = True
                                                                                                        End If

                                                                                                        ' Only a fully built message reaches the send. Every
                                                                                                        ' other path returns False.
                                                                                                        If BooleanSendConstructedMailMessage = True Then

                                                                                                            ' The port test compares the integer's text form,
                                                                                                            ' and ToLower has no effect on digits. For example,
                                                                                                            ' 587 gives "587" and adds the CDO port field. Port
                                                                                                            ' 25 adds nothing, and so does any other number,
                                                                                                            ' such as 8080.
                                                                                                            Try

                                                                                                                ' ************************************************************************************************
                                                                                                                ' Set the port number...
                                                                                                                ' ************************************************************************************************
                                                                                                                If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                                                                                                                    ' Fields entries are passed to the underlying CDO
                                                                                                                    ' configuration by their schema name, so this key
                                                                                                                    ' string must stay exactly as written.
                                                                                                                    ObjectMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                End If

                                                                                                                ' ************************************************************************************************
                                                                                                                ' Set the SMTP server to use to send the email message...
                                                                                                                ' ************************************************************************************************
                                                                                                                SmtpMail.SmtpServer = ReceivedSMTPServerAddress

                                                                                                                ' ************************************************************************************************
                                                                                                                ' Send the mail message...
                                                                                                                ' ************************************************************************************************
                                                                                                                SmtpMail.Send(ObjectMailMessage)
                                                                                                                ' True is set only after Send returns without
                                                                                                                ' throwing.
                                                                                                                ReturnValue = True

                                                                                                            Catch ObjectException As Exception
                                                                                                                ' ************************************************************************************************
                                                                                                                ' Handle the error...
                                                                                                                ' ************************************************************************************************
                                                                                                                If ObjectException.Message.ToString <> Nothing Then
                                                                                                                    ' The exception's message is treated as the server's
                                                                                                                    ' response. A non-empty message is quoted in full in
                                                                                                                    ' the stored text.
                                                                                                                    If ObjectException.Message.ToString <> "" Then
                                                                                                                        ' For a message X, the stored text is "Unable to
                                                                                                                        ' send email.", a blank line, "The SMTP response
                                                                                                                        ' was...", a blank line, X and a final CRLF. This
                                                                                                                        ' send Catch is the only place in the function that
                                                                                                                        ' sets GlobalServerResponseString.
                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "The SMTP response was..." & vbCrLf & vbCrLf & ObjectException.Message.ToString & vbCrLf
                                                                                                                    Else
                                                                                                                        ' An empty exception message gives the shorter "no
                                                                                                                        ' SMTP response" text.
                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' The Nothing case gets the same text as the empty
                                                                                                                    ' case.
                                                                                                                    GlobalServerResponseString = "Unable to send email." & vbCrLf & vbCrLf & "There was no SMTP response." & vbCrLf
                                                                                                                End If
                                                                                                                ' The failure is recorded only in
                                                                                                                ' GlobalServerResponseString and this return value.
                                                                                                                ' Nothing is printed or logged here.
                                                                                                                ReturnValue = False
                                                                                                            End Try

                                                                                                        Else

                                                                                                            ' This branch is reached when the second attachment
                                                                                                            ' pass failed. No response text is stored.
                                                                                                            ReturnValue = False

                                                                                                        End If

                                                                                                    Catch ObjectException As Exception

                                                                                                        ' An exception while building the message, such as
                                                                                                        ' from a header or attachment step outside the inner
                                                                                                        ' Try, ends here and returns False.
                                                                                                        ReturnValue = False

                                                                                                    End Try

                                                                                                Else

                                                                                                    ' The first attachment pass failed, or the list was
                                                                                                    ' empty, so no message was built.
                                                                                                    ReturnValue = False

                                                                                                End If

                                                                                            Else
                                                                                                ' A blank server address is rejected.
                                                                                                ReturnValue = False
                                                                                            End If
                                                                                        Else
                                                                                            ' Because VB treats a Nothing string as equal to "",
                                                                                            ' this branch is taken for both Nothing and "".
                                                                                            ReturnValue = False
                                                                                        End If

                                                                                    Else
                                                                                        ' The importance word was not low, normal or high
                                                                                        ' after trimming and lowercasing. For example,
                                                                                        ' "urgent" ends here.
                                                                                        ReturnValue = False
                                                                                    End If

                                                                                Else
                                                                                    ' A blank importance is rejected.
                                                                                    ReturnValue = False
                                                                                End If
                                                                            Else
                                                                                ' Because VB treats a Nothing string as equal to "",
                                                                                ' this branch is taken for both Nothing and "".
                                                                                ReturnValue = False
                                                                            End If
                                                                        Else
                                                                            ' An empty body is rejected.
                                                                            ReturnValue = False
                                                                        End If
                                                                    Else
                                                                        ' Because VB treats a Nothing string as equal to "",
                                                                        ' a blank body also takes this branch.
                                                                        ReturnValue = False
                                                                    End If
                                                                Else
                                                                    ' Only a Nothing subject fails. An empty subject was
                                                                    ' accepted above.
                                                                    ReturnValue = False
                                                                End If
                                                            Else
                                                                ' The reply-to display name was not empty and failed
                                                                ' IsForenameSurnameValid.
                                                                ReturnValue = False
                                                            End If
                                                        Else
                                                            ' A Nothing reply-to display name fails, because the
                                                            ' test above is a reference check. Callers pass ""
                                                            ' when there is no name.
                                                            ReturnValue = False
                                                        End If
                                                    Else
                                                        ' The reply-to address was not empty and failed
                                                        ' IsEmailAddressValid.
                                                        ReturnValue = False
                                                    End If
                                                Else
                                                    ' A Nothing reply-to address fails. Callers pass ""
                                                    ' to leave the Reply-To header out.
                                                    ReturnValue = False
                                                End If
                                            Else
                                                ' The From display name was not empty and failed
                                                ' IsForenameSurnameValid.
                                                ReturnValue = False
                                            End If
                                        Else
                                            ' A Nothing From display name fails.
                                            ReturnValue = False
                                        End If
                                    Else
                                        ' The From address failed IsEmailAddressValid.
                                        ReturnValue = False
                                    End If
                                Else
                                    ' A blank From address is rejected.
                                    ReturnValue = False
                                End If
                            Else
                                ' Because VB treats a Nothing string as equal to "", this branch
                                ' is taken for both Nothing and "".
                                ReturnValue = False
                            End If
                        Else
                            ' The To display name was not empty and failed IsForenameSurnameValid.
                            ReturnValue = False
                        End If
                    Else
                        ' A Nothing To display name fails.
                        ReturnValue = False
                    End If
                Else
                    ' The To address failed IsEmailAddressValid.
                    ReturnValue = False
                End If
            Else
                ' A blank To address is rejected.
                ReturnValue = False
            End If
        Else
            ' Because VB treats a Nothing string as equal to "", a blank To address also takes
            ' this branch.
            ReturnValue = False
        End If

        ' True means SmtpMail.Send returned without an exception. False covers every failed check
        ' and every failure during building or sending. Only a send failure leaves explanatory
        ' text in GlobalServerResponseString.
        Return ReturnValue

    End Function

End Module
