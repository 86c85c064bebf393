' Validates and sends one HTML email through an SMTP server with username and password
' authentication over SSL, and separately normalizes decimal numeric strings. The email function
' runs a long chain of nested checks on every argument: addresses, display names, subject, body,
' importance, server, attachments and credentials. Any failed check falls through to an Else that
' leaves the result False. Only when every check passes does it build a
' System.Web.Mail.MailMessage, add CDO configuration fields for authentication and SSL, attach the
' files, and send while holding a lock on the shared SmtpMail settings. Address, name, path and
' file checks are delegated to other GlobalLibraryDLL helpers, so their rules decide what is
' accepted here. The numeric formatter accepts only digits and one decimal point, forces a
' fractional part, rejects leading zeros, strips trailing fractional zeros, and returns an empty
' string for any rejected input.
Imports System.data
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Web.Mail.SmtpMail
Imports System.Security
Imports System.Security.Cryptography
Imports System.Convert
Imports System.Configuration
Imports System.DirectoryServices
Imports System.Collections
Imports Microsoft.Win32


Partial Public Class GlobalLibraryDLL


#Region "Email"


    ''' <summary>
    ''' Returns True only when the message was handed to SmtpMail.Send without an exception; every
    ''' rejected argument, failed attachment or thrown error gives False, and the caller cannot tell
    ''' which. Parameters are consumed in the order of the nesting below: To address and name, From
    ''' address and name, Reply-To address and name, subject, body, importance, server, attachments,
    ''' then username and password. No message object exists until all of these pass, so a rejected
    ''' argument has no side effects. Attachments must be full server file paths, because they are
    ''' checked for existence on this machine.
    ''' </summary>
    Public Shared Function SendSSLAuthenticatedHTMLEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As System.Collections.ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        ' Starts False so that every path that does not reach a successful send returns False
        ' without needing its own assignment.
        Dim ReturnValue As Boolean = False


        ' A VB string compared with Nothing using <> treats Nothing as an empty string, so this
        ' test is False for both a null and an empty To address; either case falls to the
        ' outermost Else and returns False.
        If ReceivedToEmailAddress <> Nothing Then
            If ReceivedToEmailAddress <> "" Then
                ' The To address must pass IsEmailAddressValid; there is a single recipient, so
                ' lists of addresses are not supported by this parameter.
                If GlobalLibraryDLL.IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    ' IsNot Nothing is a reference test, so a null display name is rejected here
                    ' while an empty string passes to the next test, where it is accepted and
                    ' means the bare address is used.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' VB's Or evaluates both sides, so IsForenameSurnameValid is still called
                        ' when the name is empty; the empty case passes regardless of what it
                        ' returns.
                        If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    ' The From address gets the same rules as the To address: it
                                    ' is required and must pass IsEmailAddressValid.
                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                                ' The Reply-To address must not be Nothing but may
                                                ' be an empty string, which later means no Reply-To
                                                ' header is added at all.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' A Reply-To display name is validated even when the
                                                            ' Reply-To address is empty, but it is then never
                                                            ' used because the header is skipped.
                                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then
                                                                ' The subject must not be Nothing, but an empty
                                                                ' subject is accepted and simply leaves the message
                                                                ' Subject unset.
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    ' Unlike the subject, the body is required: both
                                                                    ' Nothing and an empty string are rejected through
                                                                    ' the string comparison with Nothing.
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        If ReceivedMessageBodyString <> "" Then
                                                                            If ReceivedImportance <> Nothing Then
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Importance is matched after Trim and ToLower, so "
                                                                                    ' High " or "LOW" are accepted; any other word, such
                                                                                    ' as "urgent", returns False rather than falling
                                                                                    ' back to normal priority.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            ' The server address is only checked for being
                                                                                            ' non-empty; its form is not validated, so a bad
                                                                                            ' host name surfaces later as an exception from Send
                                                                                            ' and a False result.
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                ' ATTACHMENTSACCEPTEDFLAG ENDS TRUE WHEN THE ATTACHMENT LIST IS
                                                                                                ' ACCEPTABLE, AND ONLY TRUE LETS THE SEND CONTINUE.
                                                                                                Dim AttachmentsAcceptedFlag As Boolean = False
                                                                                                ' A Nothing list means no attachments and is
                                                                                                ' accepted (set True below), but a list object with
                                                                                                ' zero entries is rejected (set False below), so
                                                                                                ' callers without attachments must pass Nothing
                                                                                                ' rather than an empty list.
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                        Dim TestAttachmentCounter As Integer = 0
                                                                                                        Dim TestAttachmentErrorFlag As Boolean = False
                                                                                                        ' Every entry is checked without breaking early; the
                                                                                                        ' error flag only ever moves from False to True, so
                                                                                                        ' one bad entry anywhere in the list rejects the
                                                                                                        ' whole send.
                                                                                                        For TestAttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            ' Each entry is compared as a string with Nothing
                                                                                                            ' and "", so null and empty entries both count as
                                                                                                            ' bad entries.
                                                                                                            If ReceivedAttachmentsArrayList(TestAttachmentCounter) <> Nothing Then
                                                                                                                If ReceivedAttachmentsArrayList(TestAttachmentCounter) <> "" Then
                                                                                                                    ' The whole path goes through IsFilePathValid, and
                                                                                                                    ' the file name part taken from it by
                                                                                                                    ' GetEndFilenameFromCompleteFilePath is checked
                                                                                                                    ' again by IsFilenameValid.
                                                                                                                    If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList(TestAttachmentCounter)) = True Then
                                                                                                                        If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(TestAttachmentCounter))) = True Then
                                                                                                                            ' The file must exist at the given server path; the
                                                                                                                            ' empty Then branch means a passing entry leaves the
                                                                                                                            ' error flag untouched.
                                                                                                                            If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(TestAttachmentCounter)) = True Then
                                                                                                                            Else
                                                                                                                                TestAttachmentErrorFlag = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            TestAttachmentErrorFlag = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        TestAttachmentErrorFlag = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    TestAttachmentErrorFlag = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                TestAttachmentErrorFlag = True
                                                                                                            End If
                                                                                                        Next
                                                                                                        ' ANY BAD ENTRY MAKES ATTACHMENTSACCEPTEDFLAG FALSE, WHICH STOPS
                                                                                                        ' THE SEND.
                                                                                                        If TestAttachmentErrorFlag = True Then
                                                                                                            AttachmentsAcceptedFlag = False
                                                                                                        Else
                                                                                                            AttachmentsAcceptedFlag = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' Non-null but empty attachment list: rejected, so
                                                                                                        ' the send does not continue.
                                                                                                        AttachmentsAcceptedFlag = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' No attachment list at all: accepted, and the
                                                                                                    ' second pass below also treats Nothing as nothing
                                                                                                    ' to attach.
                                                                                                    AttachmentsAcceptedFlag = True
                                                                                                End If

                                                                                                If AttachmentsAcceptedFlag = True Then

                                                                                                    ' The username is required; both Nothing and an
                                                                                                    ' empty string are rejected.
                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        If ReceivedUsername <> "" Then
                                                                                                            ' The username may not contain a space, tab,
                                                                                                            ' carriage return or line feed; for example "a b" is
                                                                                                            ' rejected, while punctuation such as "@" or "." is
                                                                                                            ' allowed.
                                                                                                            If (ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1) Then

                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    ' The password only has to be non-empty; its
                                                                                                                    ' characters are not checked, so spaces and other
                                                                                                                    ' whitespace are allowed in it.
                                                                                                                    If ReceivedPassword <> "" Then

                                                                                                                        ' This Try covers building the message, adding
                                                                                                                        ' attachments and sending; any exception not caught
                                                                                                                        ' by the inner handlers lands in the Catch below and
                                                                                                                        ' gives False.
                                                                                                                        Try

                                                                                                                            ' The message is built fresh on each call and only
                                                                                                                            ' handed to SmtpMail once every attachment has been
                                                                                                                            ' added.
                                                                                                                            Dim MyNewHTMLMailMessage As New System.Web.Mail.MailMessage()

                                                                                                                            If ReceivedToDisplayName <> "" Then
                                                                                                                                ' With a display name the To field takes the form
                                                                                                                                ' "Display Name <address>"; without one it is the
                                                                                                                                ' bare address.
                                                                                                                                MyNewHTMLMailMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                MyNewHTMLMailMessage.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            If ReceivedFromDisplayName <> "" Then
                                                                                                                                ' The From field follows the same rule as To:
                                                                                                                                ' "Display Name <address>" when a name was given,
                                                                                                                                ' otherwise the address alone.
                                                                                                                                MyNewHTMLMailMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                MyNewHTMLMailMessage.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            ' The Reply-To header is added only when an address
                                                                                                                            ' was given; a display name given without an address
                                                                                                                            ' is ignored.
                                                                                                                            If ReceivedReplyToEmailAddress <> "" Then
                                                                                                                                If ReceivedReplyToDisplayName <> "" Then
                                                                                                                                    ' Reply-To is written as a raw header because it is
                                                                                                                                    ' set through the Headers collection, using the same
                                                                                                                                    ' "Display Name <address>" form as To and From.
                                                                                                                                    MyNewHTMLMailMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    MyNewHTMLMailMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                            ' An empty subject is left unset rather than
                                                                                                                            ' assigned, so the message goes out with whatever
                                                                                                                            ' default subject MailMessage holds.
                                                                                                                            If ReceivedMessageSubject <> "" Then
                                                                                                                                MyNewHTMLMailMessage.Subject = ReceivedMessageSubject
                                                                                                                            End If

                                                                                                                            MyNewHTMLMailMessage.BodyFormat = System.Web.Mail.MailFormat.Html ' : CHANGES THE FORMAT OF THE MESSAGE TO HTML

                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                MyNewHTMLMailMessage.Priority = System.Web.Mail.MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                MyNewHTMLMailMessage.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                MyNewHTMLMailMessage.Priority = System.Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                MyNewHTMLMailMessage.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            End If

                                                                                                                            ' The body is wrapped in two CRLF pairs before and
                                                                                                                            ' after; as the format is HTML, a mail client
                                                                                                                            ' rendering it treats these line breaks as
                                                                                                                            ' whitespace rather than as blank lines.
                                                                                                                            MyNewHTMLMailMessage.Body = vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf

                                                                                                                            ' : THE CODE LINES BELOW SETS THE MAIL SERVER TO REQUIRE AUTHENTICATION
                                                                                                                            MyNewHTMLMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                                                                                                                            ' : AUTHENTICATE WITH THE RECEIVED USERNAME AND PASSWORD
                                                                                                                            MyNewHTMLMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            ' The username and password are stored as plain
                                                                                                                            ' string values in the message's own Fields
                                                                                                                            ' collection, so the credentials travel with this
                                                                                                                            ' message object rather than with the shared
                                                                                                                            ' SmtpMail settings.
                                                                                                                            MyNewHTMLMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                                            ' : SEND OVER SSL ON PORT 443
                                                                                                                            MyNewHTMLMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")
                                                                                                                            ' These CDO fields are also per message; the server
                                                                                                                            ' name is not among them and is applied separately
                                                                                                                            ' through SmtpMail.SmtpServer when sending.
                                                                                                                            MyNewHTMLMailMessage.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", "443")

                                                                                                                            ' THE ATTACHMENT CHECKS ARE REPEATED WHILE ADDING,
                                                                                                                            ' SO A FILE THAT FAILS NOW, E.G. ONE REMOVED SINCE
                                                                                                                            ' THE FIRST PASS, STILL STOPS THE SEND. ATTACHMENTSADDEDFLAG
                                                                                                                            ' HAS THE SAME MEANING AS ATTACHMENTSACCEPTEDFLAG: TRUE MEANS THE
                                                                                                                            ' LIST IS ACCEPTABLE.
                                                                                                                            Dim AttachmentsAddedFlag As Boolean = False
                                                                                                                            ' The same Nothing and empty-list rules as the first
                                                                                                                            ' pass apply: Nothing attaches nothing and is
                                                                                                                            ' accepted, an empty list is rejected.
                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                                                    Dim AttachmentCounter As Integer = 0
                                                                                                                                    Dim AttachmentErrorFlag As Boolean = False
                                                                                                                                    ' Like the first pass, the loop does not stop at the
                                                                                                                                    ' first error, so later valid files are still added
                                                                                                                                    ' even after an earlier one failed.
                                                                                                                                    For AttachmentCounter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                                        If ReceivedAttachmentsArrayList(AttachmentCounter) <> Nothing Then
                                                                                                                                            If ReceivedAttachmentsArrayList(AttachmentCounter) <> "" Then
                                                                                                                                                If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                                                    If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(AttachmentCounter))) = True Then
                                                                                                                                                        If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(AttachmentCounter)) = True Then
                                                                                                                                                            Try
                                                                                                                                                                ' Creating or adding a MailAttachment can throw for
                                                                                                                                                                ' a file that cannot be read; that is caught per
                                                                                                                                                                ' file, so the loop keeps going and the failure only
                                                                                                                                                                ' sets the error flag.
                                                                                                                                                                MyNewHTMLMailMessage.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList(AttachmentCounter)))
                                                                                                                                                            Catch ex As Exception
                                                                                                                                                                AttachmentErrorFlag = True
                                                                                                                                                            End Try
                                                                                                                                                        Else
                                                                                                                                                            AttachmentErrorFlag = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        AttachmentErrorFlag = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    AttachmentErrorFlag = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                AttachmentErrorFlag = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            AttachmentErrorFlag = True
                                                                                                                                        End If
                                                                                                                                    Next
                                                                                                                                    ' Attachments already added before a failure stay on
                                                                                                                                    ' the message object, but with the flag set the
                                                                                                                                    ' message is never sent and the object is simply
                                                                                                                                    ' dropped.
                                                                                                                                    If AttachmentErrorFlag = True Then
                                                                                                                                        AttachmentsAddedFlag = False
                                                                                                                                    Else
                                                                                                                                        AttachmentsAddedFlag = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    ' Empty list on the second pass: rejected, matching
                                                                                                                                    ' the first pass.
                                                                                                                                    AttachmentsAddedFlag = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' No attachment list: nothing to add, so the send
                                                                                                                                ' may go ahead.
                                                                                                                                AttachmentsAddedFlag = True
                                                                                                                            End If

                                                                                                                            ' The send happens only when every listed file was
                                                                                                                            ' attached; a partly attached message is never sent.
                                                                                                                            If AttachmentsAddedFlag = True Then

                                                                                                                                Try

                                                                                                                                    ' SmtpMail.SmtpServer is a shared static setting, so
                                                                                                                                    ' the lock on the SmtpMail type keeps another thread
                                                                                                                                    ' that also locks this type from changing the server
                                                                                                                                    ' between assigning it and sending; code elsewhere
                                                                                                                                    ' that sets SmtpServer without this lock is not held
                                                                                                                                    ' back.
                                                                                                                                    SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                                                        System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                                        ' Send uses the server just assigned together with
                                                                                                                                        ' the authentication and SSL fields already stored
                                                                                                                                        ' on the message.
                                                                                                                                        System.Web.Mail.SmtpMail.Send(MyNewHTMLMailMessage)
                                                                                                                                    End SyncLock
                                                                                                                                    ' Reached only when Send returned without throwing,
                                                                                                                                    ' which shows the message was handed to the server,
                                                                                                                                    ' not that it was delivered.
                                                                                                                                    ReturnValue = True

                                                                                                                                Catch ex As Exception
                                                                                                                                    ' Connection, authentication or SSL failures thrown
                                                                                                                                    ' by Send are turned into False; the exception
                                                                                                                                    ' details are discarded.
                                                                                                                                    ReturnValue = False
                                                                                                                                End Try

                                                                                                                            Else
                                                                                                                                ' At least one attachment failed while being added,
                                                                                                                                ' so nothing was sent.
                                                                                                                                ReturnValue = False
                                                                                                                            End If

                                                                                                                        Catch ex As Exception
                                                                                                                            ' An exception while building the message outside
                                                                                                                            ' the inner Try blocks also gives False instead of
                                                                                                                            ' reaching the caller.
                                                                                                                            ReturnValue = False
                                                                                                                        End Try

                                                                                                                    Else
                                                                                                                        ' Password was Nothing or empty.
                                                                                                                        ReturnValue = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' Password was Nothing (compared as an empty
                                                                                                                    ' string).
                                                                                                                    ReturnValue = False
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' Username contained a space, tab, carriage return
                                                                                                                ' or line feed.
                                                                                                                ReturnValue = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            ReturnValue = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        ReturnValue = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' The first attachment pass rejected the list: an
                                                                                                    ' empty list, or an entry that was null, empty,
                                                                                                    ' invalid or missing from the server.
                                                                                                    ReturnValue = False
                                                                                                End If
                                                                                            Else
                                                                                                ReturnValue = False
                                                                                            End If
                                                                                        Else
                                                                                            ReturnValue = False
                                                                                        End If
                                                                                    Else
                                                                                        ' Importance was not low, normal or high after
                                                                                        ' trimming and lowering case.
                                                                                        ReturnValue = False
                                                                                    End If
                                                                                Else                '   "If ReceivedImportance <> "" Then"
                                                                                    ReturnValue = False
                                                                                End If
                                                                            Else                '   "If ReceivedImportance <> Nothing Then"
                                                                                ReturnValue = False
                                                                            End If
                                                                        Else                '   "If ReceivedMessageBodyString <> "" Then"
                                                                            ReturnValue = False
                                                                        End If
                                                                    Else                '   "If ReceivedMessageBodyString <> Nothing Then"
                                                                        ReturnValue = False
                                                                    End If
                                                                Else                '   "If ReceivedMessageSubject IsNot Nothing Then"
                                                                    ReturnValue = False
                                                                End If
                                                            Else                '   "If (GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "") Then"
                                                                ReturnValue = False
                                                            End If
                                                        Else                '   "If ReceivedReplyToDisplayName IsNot Nothing Then"
                                                            ReturnValue = False
                                                        End If
                                                    Else                '   "If GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then"
                                                        ReturnValue = False
                                                    End If
                                                Else                '   "If ReceivedReplyToEmailAddress IsNot Nothing Then"
                                                    ReturnValue = False
                                                End If
                                            Else
                                                ' The From display name was neither empty nor
                                                ' accepted by IsForenameSurnameValid.
                                                ReturnValue = False
                                            End If
                                        Else
                                            ReturnValue = False
                                        End If
                                    Else
                                        ' The From address failed IsEmailAddressValid.
                                        ReturnValue = False
                                    End If
                                Else
                                    ReturnValue = False
                                End If
                            Else
                                ReturnValue = False
                            End If
                        Else
                            ' The To display name was neither empty nor accepted by
                            ' IsForenameSurnameValid.
                            ReturnValue = False
                        End If
                    Else
                        ' The To display name was Nothing; an empty string would have been
                        ' accepted.
                        ReturnValue = False
                    End If
                Else
                    ' The To address failed IsEmailAddressValid.
                    ReturnValue = False
                End If
            Else
                ReturnValue = False
            End If
        Else
            ' The To address was Nothing or empty.
            ReturnValue = False
        End If

        ' The single exit point returns whatever the nested branches left in ReturnValue, which is
        ' True only after a successful Send.
        Return ReturnValue

    End Function


#End Region


#Region "String"


    ''' <summary>
    ''' Returns a normalized decimal string, or an empty string for any rejected input, so callers
    ''' test for "" to detect failure. The input is trimmed, must contain only characters accepted
    ''' by IsCharacterANumericCharacter plus ".", gets ".0" forced onto it when it has no fractional
    ''' part, and must have exactly one decimal point and no leading zero in the whole part.
    ''' Trailing fractional zeros are then stripped, and the point is dropped when nothing is left
    ''' after it. Examples: "20.30" gives "20.3", "5" gives "5", "10.00" gives "10", "0.50" gives
    ''' "0.5", while "03", ".5" and "30.50.24" give "".
    ''' </summary>
    Public Shared Function ProperlyFormatNumericString(ByVal ReceivedNumericString As String) As String

        ' Defaults to the empty string, which doubles as the failure value on every rejecting
        ' branch.
        Dim ReturnValue As String = ""

        ' Comparing with Nothing using <> treats Nothing as "", so both a null and an empty input
        ' return "".
        If ReceivedNumericString <> Nothing Then
            If ReceivedNumericString <> "" Then

                ' Trimming happens after the first emptiness check, so input made only of spaces
                ' is caught by the next check and returns "".
                ReceivedNumericString = ReceivedNumericString.Trim

                If ReceivedNumericString <> "" Then

                    ' : NOTE THAT "Valid" NUMERIC STRING INPUTS IN THIS CONTEXT MUST
                    '   CONTAIN ONLY NUMERICS 0 TO 9 AND THE "." CHARACTER.

                    ' : INSURES THAT NO NON NUMERIC CHARACTERS ARE PRESENT
                    Dim CharacterCounter As Integer = 0
                    ' Set True by any disallowed character; the loop runs over the whole string
                    ' and never clears the flag, so one bad character anywhere rejects the input.
                    Dim FoundNonNumericCharacterFlag As Boolean = False
                    ' Checks one character at a time with Substring(i, 1), allowing a character
                    ' only if the numeric helper accepts it or it is ".".
                    For CharacterCounter = 0 To ReceivedNumericString.Length - 1
                        If GlobalLibraryDLL.IsCharacterANumericCharacter(ReceivedNumericString.Substring(CharacterCounter, 1)) = True _
                                Or ReceivedNumericString.Substring(CharacterCounter, 1) = "." Then
                        Else
                            FoundNonNumericCharacterFlag = True
                        End If
                    Next
                    If FoundNonNumericCharacterFlag = False Then

                        ' : THE TWO CODE LINES BELOW INSURE THAT EVEN IF THE END USER DOES NOT
                        '   INSERT A DECIMAL PLACE AMOUNT THE DECIMAL PLACE AMOUNT IS ENTERED BY
                        '   THE SYSTEM.
                        If ReceivedNumericString.IndexOf(".") = -1 Then
                            ReceivedNumericString = ReceivedNumericString & "."
                        End If
                        ' A string ending in "." gets a "0" appended, so both "12" and "12."
                        ' become "12.0" before splitting.
                        If ReceivedNumericString.Substring(ReceivedNumericString.Length - 1, 1) = "." Then
                            ReceivedNumericString = ReceivedNumericString & "0"
                        End If

                        ' : REJECTS MORE THAN ONE DECIMAL POINT, I.E. "30.50.24"
                        Dim NumericStringSplit() As String = ReceivedNumericString.Split(".".ToCharArray)
                        ' Only exactly two parts is accepted; more than one decimal point returns
                        ' "".
                        If NumericStringSplit.Length = 2 Then

                            ' : REJECTS A MISSING WHOLE PART AND WHOLE PARTS PREFIXED WITH A ZERO, I.E. "03"
                            If NumericStringSplit(0) <> Nothing Then
                                ' An empty whole part, as in ".5", is rejected rather than read as
                                ' "0.5".
                                If NumericStringSplit(0) <> "" Then
                                    ' A single-digit whole part is always allowed, so "0.5"
                                    ' passes, but longer whole parts may not start with "0", so
                                    ' "00.5" and "007" return "". The left test guarantees length
                                    ' 1 or more, so Substring(0, 1) cannot run on an empty string.
                                    If NumericStringSplit(0).Length = 1 Or NumericStringSplit(0).Substring(0, 1) <> "0" Then
                                        If NumericStringSplit(1) <> Nothing Then
                                            If NumericStringSplit(1) <> "" Then
                                                ' : LOOPS THROUGH THE DECIMAL PART AND REMOVES ANY FOUND TRAILING
                                                '   ZEROS. IN THIS WAY IF A FIGURE IS ENTERED LIKE "20.30", AFTER
                                                '   PROCESSING IT WILL STATE "20.3"
                                                Dim ZeroArrayElementLength As Integer = NumericStringSplit(1).Length
                                                Dim ArrayElementZeroCounter As Integer = 0
                                                For ArrayElementZeroCounter = 0 To ZeroArrayElementLength - 1
                                                    ' Only a trailing "0" is removed; once the last
                                                    ' character is non-zero the remaining passes change
                                                    ' nothing. Example: "300" becomes "30", then "3",
                                                    ' then stays "3", giving "20.3" for input "20.300".
                                                    If NumericStringSplit(1).Substring(NumericStringSplit(1).Length - 1, 1) = "0" Then
                                                        NumericStringSplit(1) = NumericStringSplit(1).Substring(0, NumericStringSplit(1).Length - 1)
                                                    End If
                                                Next

                                                ' When every fractional digit was zero the part is
                                                ' now empty, so the whole number is returned without
                                                ' a point: "10.00" gives "10" and "5" gives "5".
                                                If NumericStringSplit(1) <> "" Then
                                                    ReturnValue = NumericStringSplit(0) & "." & NumericStringSplit(1)
                                                Else
                                                    ReturnValue = NumericStringSplit(0)
                                                End If
                                            Else
                                                ' The fractional part was empty; any input reaching
                                                ' this point already had "0" added after a trailing
                                                ' point, so this is a defensive rejection.
                                                ReturnValue = ""
                                            End If
                                        Else
                                            ReturnValue = ""
                                        End If
                                    Else
                                        ' The whole part had a leading zero and more than one
                                        ' digit.
                                        ReturnValue = ""
                                    End If
                                Else
                                    ' The whole part was empty, as in ".5".
                                    ReturnValue = ""
                                End If
                            Else
                                ReturnValue = ""
                            End If

                        Else
                            ' More than one decimal point.
                            ReturnValue = ""
                        End If

                    Else
                        ' A character other than a digit or "." was found.
                        ReturnValue = ""
                    End If

                Else
                    ' The input held only whitespace.
                    ReturnValue = ""
                End If

            Else
                ReturnValue = ""
            End If
        Else
            ReturnValue = ""
        End If

        ' Returns the normalized string, or "" when any step rejected the input.
        Return ReturnValue

    End Function


#End Region


End Class
