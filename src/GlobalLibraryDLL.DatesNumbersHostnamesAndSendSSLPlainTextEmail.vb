Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Web.Mail
Imports System.Text.RegularExpressions
Imports System.IO




Partial Public Class GlobalLibraryDLL

    '
    ' The Partial keyword means the rest of the code in this class is located in other 
    ' .VB files. This file must be included when compiling for any class methods to be
    ' useable.
    '



    Public Shared Function GetDateOfFirstDayOfWeekContainingDate(ByVal ReceivedDate As Date) As Date

        '
        ' This function returns what the first day of the week was for
        ' the week containing the passed date. The passed date can be 
        ' any day of the week. The passed date with the time part set
        ' to 00:00:00 will be returned for the start of whatever week contains
        ' the passed date. The week is considered to be Monday through Sunday, with
        ' Monday being the first day.
        ' If the date is at all invalid, then 0:00:00 on the
        ' beginning of the year 1 will be returned (01/01/0001 00:00:00).
        '
        ' The date passed to this function can contain a time portion, but
        ' the time portion will not be considered in any operations.
        '
        ' Start of code for function
        '
        Dim CurrentFormattedFoundDate As Date = New Date
        '
        ' Start getting first day of week
        '
        If ReceivedDate.DayOfWeek = DayOfWeek.Monday Then
            '
            ' Passed date is the actual week start date already
            ' so just convert to month/day/year.
            '
            CurrentFormattedFoundDate = ReceivedDate
            '
            ' Convert to date object so its format is month/day/year, and set time to 0:00:00
            '
            CurrentFormattedFoundDate = Convert.ToDateTime(CurrentFormattedFoundDate.ToString("yyyy-MM-dd") + " 00:00:00")

        ElseIf ReceivedDate.DayOfWeek = DayOfWeek.Tuesday Then
            '
            ' Subtract day 1 from date for week start
            '
            CurrentFormattedFoundDate = ReceivedDate.AddDays(-1)
            '
            ' Convert to date object so its format is month/day/year, and set time to 0:00:00
            '
            CurrentFormattedFoundDate = Convert.ToDateTime(CurrentFormattedFoundDate.ToString("yyyy-MM-dd") + " 00:00:00")

        ElseIf ReceivedDate.DayOfWeek = DayOfWeek.Wednesday Then
            '
            ' Subtract day 2 from date for week start
            '
            CurrentFormattedFoundDate = ReceivedDate.AddDays(-2)
            '
            ' Convert to date object so its format is month/day/year, and set time to 0:00:00
            '
            CurrentFormattedFoundDate = Convert.ToDateTime(CurrentFormattedFoundDate.ToString("yyyy-MM-dd") + " 00:00:00")

        ElseIf ReceivedDate.DayOfWeek = DayOfWeek.Thursday Then
            '
            ' Subtract day 3 from date for week start
            '
            CurrentFormattedFoundDate = ReceivedDate.AddDays(-3)
            '
            ' Convert to date object so its format is month/day/year, and set time to 0:00:00
            '
            CurrentFormattedFoundDate = Convert.ToDateTime(CurrentFormattedFoundDate.ToString("yyyy-MM-dd") + " 00:00:00")

        ElseIf ReceivedDate.DayOfWeek = DayOfWeek.Friday Then
            '
            ' Subtract day 4 from date for week start
            '
            CurrentFormattedFoundDate = ReceivedDate.AddDays(-4)
            '
            ' Convert to date object so its format is month/day/year, and set time to 0:00:00
            '
            CurrentFormattedFoundDate = Convert.ToDateTime(CurrentFormattedFoundDate.ToString("yyyy-MM-dd") + " 00:00:00")

        ElseIf ReceivedDate.DayOfWeek = DayOfWeek.Saturday Then
            '
            ' Subtract day 5 from date for week start
            '
            CurrentFormattedFoundDate = ReceivedDate.AddDays(-5)
            '
            ' Convert to date object so its format is month/day/year, and set time to 0:00:00
            '
            CurrentFormattedFoundDate = Convert.ToDateTime(CurrentFormattedFoundDate.ToString("yyyy-MM-dd") + " 00:00:00")

        ElseIf ReceivedDate.DayOfWeek = DayOfWeek.Sunday Then
            '
            ' Subtract day 6 from date for week start
            '
            CurrentFormattedFoundDate = ReceivedDate.AddDays(-6)
            '
            ' Convert to date object so its format is month/day/year, and set time to 0:00:00
            '
            CurrentFormattedFoundDate = Convert.ToDateTime(CurrentFormattedFoundDate.ToString("yyyy-MM-dd") + " 00:00:00")

        Else
            '
            ' Invalid day returned
            '
            CurrentFormattedFoundDate = Nothing
            '
        End If
        '
        ' Return data
        '
        Return CurrentFormattedFoundDate
        '
    End Function


    ''' <summary>
    ''' Checks only the last digit of the number's text. For example, -36 ends in "6" and returns
    ''' True, 7 returns False, and 0 returns True through the Else branch below.
    ''' </summary>
    Public Shared Function IsIntegerAnEvenNumber(ByVal ReceivedInteger As Integer) As Boolean

        '
        ' Returns true if the passed integer is an even number (zero counts as even).
        ' Returns false if odd, decimal, or invalid.
        '
        '
        ' Start of code for function
        '
        Dim FoundBoolean As Boolean = False
        '
        If ReceivedInteger <> 0 Then
            If IsNumeric(ReceivedInteger) = True Then
                ' Integer.ToString gives the digits with a leading minus sign for negative values,
                ' so the last character is always the units digit. For example, -36 gives "-36",
                ' which ends in "6".
                Dim TempString As String = ReceivedInteger.ToString
                If TempString <> Nothing Then
                    If TempString <> "" Then
                        If TempString.Length >= 1 Then
                            '
                            ' Make sure that if string is at least 2 digits, that the first digit is not a 0
                            ' (example, 04), in which case the 4 is considered an odd number. If the string is just
                            ' one character, then include 0
                            '
                            If TempString.Length = 1 Or TempString.Substring(0, 1) <> "0" Then
                                If TempString.IndexOf(".") = -1 Then
                                    '
                                    ' Ending number is not a "." in a
                                    ' decimal, so we'll keep checking for 
                                    ' an even number. Otherwise, a decimal
                                    ' is an invalid number for this test.
                                    '
                                    ' Get the last digit which marks this number
                                    ' as an even or odd number.
                                    '
                                    If TempString.Substring(TempString.Length - 1, 1) = "2" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "4" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "6" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "8" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "0" Then
                                        FoundBoolean = True
                                    End If
                                Else
                                    FoundBoolean = False
                                End If
                            Else
                                FoundBoolean = False
                            End If
                        Else
                            FoundBoolean = False
                        End If
                    Else
                        FoundBoolean = False
                    End If
                Else
                    FoundBoolean = False
                End If
            Else
                FoundBoolean = False
            End If
        Else
            '
            ' The passed value is zero, which is treated as an even number.
            '
            Try
                If ReceivedInteger = 0 Then
                    ' Zero counts as even here, while IsIntegerAnOddNumber returns False for zero.
                    ' For every Integer, exactly one of the two functions returns True.
                    FoundBoolean = True
                Else
                    FoundBoolean = False
                End If
            Catch ex As Exception
                '
                ' Invalid number
                '
                FoundBoolean = False
            End Try
        End If
        '
        ' Return data
        '
        Return FoundBoolean
        '
    End Function


    ''' <summary>
    ''' Checks only the last digit of the number's text. For example, -13 gives "-13", which ends in
    ''' "3", so it returns True. 10 ends in "0", so it returns False, and zero also returns False.
    ''' </summary>
    Public Shared Function IsIntegerAnOddNumber(ByVal ReceivedInteger As Integer) As Boolean

        '
        ' Returns true if the passed integer is an odd number. Returns false if
        ' even, decimal, zero value, or invalid.
        '
        '
        ' Start of code for function
        '
        Dim FoundBoolean As Boolean = False
        '
        If ReceivedInteger <> 0 Then
            If IsNumeric(ReceivedInteger) = True Then
                Dim TempString As String = ReceivedInteger.ToString
                If TempString <> Nothing Then
                    If TempString <> "" Then
                        If TempString.Length >= 1 Then
                            '
                            ' Make sure that if string is at least 2 digits, that the first digit is not a 0
                            ' (example, 04), in which case the 4 is considered an odd number. If the string is just
                            ' one character, then include 0
                            '
                            If TempString.Length = 1 Or TempString.Substring(0, 1) <> "0" Then
                                If TempString.IndexOf(".") = -1 Then
                                    '
                                    ' Ending number is not a "." in a
                                    ' decimal, so we'll keep checking for 
                                    ' an odd number. Otherwise, a decimal
                                    ' is an invalid number for this test.
                                    '
                                    ' Get the last digit which marks this number
                                    ' as an even or odd number.
                                    '
                                    If TempString.Substring(TempString.Length - 1, 1) = "1" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "3" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "5" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "7" Then
                                        FoundBoolean = True
                                    End If
                                    If TempString.Substring(TempString.Length - 1, 1) = "9" Then
                                        FoundBoolean = True
                                    End If
                                Else
                                    FoundBoolean = False
                                End If
                            Else
                                FoundBoolean = False
                            End If
                        Else
                            FoundBoolean = False
                        End If
                    Else
                        FoundBoolean = False
                    End If
                Else
                    FoundBoolean = False
                End If
            Else
                FoundBoolean = False
            End If
        Else
            FoundBoolean = False
        End If
        '
        ' Return data
        '
        Return FoundBoolean
        '
    End Function


    ''' <summary>
    ''' Returns the first address found for the name, or "" for Nothing, blank or rejected input, an
    ''' empty result, or any lookup exception. Callers cannot tell these cases apart.
    ''' </summary>
    Public Shared Function GetIPAddressFromHostname(ByVal ReceivedHostname As String) As String

        '
        ' This function attempts to lookup the passed hostname and retrieve the associated IP address
        ' from DNS. If no DNS match is found for the hostname, a blank value is returned.
        '
        Dim CurrentIPAddress As System.Net.IPAddress()
        Dim CurrentIPHostEntry As System.Net.IPHostEntry
        ' Starts as "" so that every path that does not reach a successful lookup returns "".
        Dim FoundIPString As String = ""
        '
        ' Start of code for function
        '
        If ReceivedHostname <> Nothing Then
            If ReceivedHostname <> "" Then
                ' The name is looked up when either check accepts it, so a value only has to pass
                ' one of the two.
                If IsHostnameValid(ReceivedHostname) = True Or IsDomainNameValid(ReceivedHostname) = True Then
                    '
                    ' Hostname is valid, so try to lookup and get IP
                    '
                    Try
                        ' A failed lookup, such as an unknown host or no network, raises an
                        ' exception and is caught below, returning "".
                        CurrentIPHostEntry = System.Net.Dns.Resolve(ReceivedHostname)
                        CurrentIPAddress = CurrentIPHostEntry.AddressList
                        ' A lookup can succeed with an empty address list, and that case also
                        ' returns "".
                        If CurrentIPAddress.Length > 0 Then
                            ' Only the first address is returned, in the order the resolver gave
                            ' them, and it may be IPv4 or IPv6. ToLower only changes the hex
                            ' letters of an IPv6 address.
                            FoundIPString = CurrentIPAddress(0).ToString.ToLower.Trim
                        Else
                            FoundIPString = ""
                        End If
                    Catch ex As Exception
                        FoundIPString = ""
                    End Try
                Else
                    FoundIPString = ""
                End If
            Else
                FoundIPString = ""
            End If
        Else
            FoundIPString = ""
        End If
        '
        ' Return data
        '
        Return FoundIPString
        '
    End Function


    ''' <summary>
    ''' Returns True only after SmtpMail.Send completes without an exception. Any failed check, bad
    ''' attachment or send error returns False, and the caller cannot tell which one happened. Blank
    ''' optional values must be passed as "", not Nothing.
    ''' </summary>
    Public Shared Function SendSSLAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean
        '
        ' Sends a plain text message using user supplied data. If any of the data is missing or invalid
        ' (excluding the attachment), then a false value is returned and an email is NOT sent.
        '
        ' Attachments are optional. Pass Nothing when there are no attachments; an empty
        ' ArrayList is treated as an error and no email is sent.
        '
        ' The SMTP address can be a hostname,
        ' domain name, or IP address. If using a hostname you can use any alias, including the default
        ' "localhost" if the SMTP service is running locally on this server.
        '
        ' Uses the "ReceivedImportance" to set the importance of the sent email as "High", "Normal" or "Low".
        '
        ' The authentication used in this subroutine allows sending to a specific SMTP server using
        ' authentication built in to the server. This does not embed the authentication into emails which get
        ' forward on, but rather provides information to the SMTP server. Sending to a specific SMTP server
        ' often helps in deliverability.
        '
        '
        ' Check passed values
        '
        ' If any of these values are nothing, an empty string, or invalid, then
        ' return False. After completion of sending email, return True.
        '
        ' Start of code for function
        '
        Dim MessageSentBoolean As Boolean = False
        '
        ' Check primary information like to address and from address
        '
        If ReceivedToEmailAddress <> Nothing Then
            ' In VB, comparing a String with Nothing by <> treats Nothing as an empty string, so
            ' this test fails for both Nothing and "". The display name, reply-to and subject
            ' tests below use IsNot Nothing instead, which accepts "" but rejects Nothing.
            If ReceivedToEmailAddress <> "" Then
                If IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    ' The To display name must be a String, not Nothing. Pass "" when there is no
                    ' name, because Nothing makes the whole call return False without sending.
                    If ReceivedToDisplayName IsNot Nothing Then
                        If IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            If IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                                '
                                                ' Check reply-to values. It is OK if these are blank.
                                                '
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    ' An empty reply-to address is accepted and means no
                                                    ' Reply-To header is added. Nothing is rejected.
                                                    If IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' A reply-to display name is used only when a
                                                            ' reply-to address is also given. A name with a
                                                            ' blank address is checked here but never sent.
                                                            If IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then
                                                                '
                                                                ' Check remaining values and make sure none are null. Subject line is allowed to be empty.
                                                                ' Check importance flag. And check that SMTP server is not blank.
                                                                '
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    ' The subject only had to be non-Nothing above. The
                                                                    ' body must hold at least one character, and text
                                                                    ' that is only spaces still passes.
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        If ReceivedMessageBodyString <> "" Then
                                                                            If ReceivedImportance <> Nothing Then
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' Importance is compared after Trim and ToLower, so
                                                                                    ' " HIGH " is accepted. Any word other than low,
                                                                                    ' normal or high rejects the whole call.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        ' The SMTP server address is checked only for being
                                                                                        ' non-empty here. An unreachable or mistyped server
                                                                                        ' shows up later as a False result from Send.
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            If ReceivedSMTPServerAddress <> "" Then
                                                                                                ' Starts False and ends True only when attachments
                                                                                                ' are acceptable. That means either no list was
                                                                                                ' passed, or the list is non-empty and every item
                                                                                                ' passed all checks. Only True lets sending go
                                                                                                ' ahead.
                                                                                                Dim AttachmentsAcceptedBoolean As Boolean = False
                                                                                                '
                                                                                                ' If attachments were supplied, check that they are added using correct format. If
                                                                                                ' attachments are nothing, then skip this step.
                                                                                                '
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    ' An empty ArrayList is rejected here and nothing is
                                                                                                    ' sent. Callers with no attachments must pass
                                                                                                    ' Nothing instead.
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                        ' The loop checks every item even after one fails,
                                                                                                        ' and any single failure rejects the whole call.
                                                                                                        ' Each item must be a full file path that exists
                                                                                                        ' when this check runs.
                                                                                                        Dim counter As Integer = 0
                                                                                                        Dim AttachmentDataError As Boolean = False
                                                                                                        '
                                                                                                        For counter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            '
                                                                                                            ' Check values of each attachment
                                                                                                            '
                                                                                                            ' Note: an attachment item may be a path like C:\tests\boop.txt. If extra information is added
                                                                                                            ' to item (like ;FileNameToSaveAs=blank.txt), then it will not work as an attachment
                                                                                                            ' at this time since it is not a valid path.
                                                                                                            '
                                                                                                            If ReceivedAttachmentsArrayList(counter) <> Nothing Then
                                                                                                                If ReceivedAttachmentsArrayList(counter) <> "" Then
                                                                                                                    If IsFilePathValid(ReceivedAttachmentsArrayList(counter)) = True Then
                                                                                                                        If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(counter))) = True Then
                                                                                                                            If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(counter)) = True Then
                                                                                                                                ' File exists and is valid
                                                                                                                            Else
                                                                                                                                ' File does not exist
                                                                                                                                AttachmentDataError = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            '
                                                                                                                            ' End filename is invalid. If the file exists but no end filename or invalid characters are used for the end filename,
                                                                                                                            ' then these errors will ge detected here. An end filename is optional, but it must be filled with valid characters
                                                                                                                            ' if they will be added.
                                                                                                                            '
                                                                                                                            AttachmentDataError = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' Attachment Path to file is invalid
                                                                                                                        AttachmentDataError = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' Attachment path is blank
                                                                                                                    AttachmentDataError = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' Attachment data not found (is nothing)
                                                                                                                AttachmentDataError = True
                                                                                                            End If
                                                                                                        Next
                                                                                                        If AttachmentDataError = True Then
                                                                                                            AttachmentsAcceptedBoolean = False
                                                                                                        Else
                                                                                                            AttachmentsAcceptedBoolean = True
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' Initial attachment list did not have any values
                                                                                                        AttachmentsAcceptedBoolean = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' Attachments were not supplied, so no issues
                                                                                                    AttachmentsAcceptedBoolean = True
                                                                                                End If

                                                                                                If AttachmentsAcceptedBoolean = True Then
                                                                                                    '
                                                                                                    ' Check that auth username value is not empty and does not have spaces, tabs, or returns
                                                                                                    '
                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        If ReceivedUsername <> "" Then
                                                                                                            ' The username is rejected if it contains a space, a
                                                                                                            ' tab, a carriage return or a line feed anywhere in
                                                                                                            ' it.
                                                                                                            If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(Chr(9)) = -1 And ReceivedUsername.IndexOf(Chr(13) & Chr(10)) = -1 And ReceivedUsername.IndexOf(Chr(13)) = -1 And ReceivedUsername.IndexOf(Chr(10)) = -1 Then
                                                                                                                '
                                                                                                                ' Check that auth password value is not empty
                                                                                                                '
                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    ' The password only has to be non-empty. Any
                                                                                                                    ' characters, including spaces, are accepted and
                                                                                                                    ' passed to the server as given.
                                                                                                                    If ReceivedPassword <> "" Then
                                                                                                                        '
                                                                                                                        ' Send email
                                                                                                                        '
                                                                                                                        Try
                                                                                                                            ' Any exception while building the message, not only
                                                                                                                            ' while sending, is caught by the outer Catch and
                                                                                                                            ' returns False.
                                                                                                                            Dim CurrentMail As New System.Web.Mail.MailMessage()
                                                                                                                            '
                                                                                                                            ' Set properties for current email to send
                                                                                                                            '
                                                                                                                            If ReceivedToDisplayName <> "" Then
                                                                                                                                ' With a display name the header has the form
                                                                                                                                ' "DisplayName <address>". Without one, only the
                                                                                                                                ' bare address is used.
                                                                                                                                CurrentMail.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                CurrentMail.To = ReceivedToEmailAddress
                                                                                                                            End If
                                                                                                                            '
                                                                                                                            If ReceivedFromDisplayName <> "" Then
                                                                                                                                CurrentMail.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                CurrentMail.From = ReceivedFromEmailAddress
                                                                                                                            End If
                                                                                                                            '
                                                                                                                            ' Check for reply-to and add if one was found
                                                                                                                            '
                                                                                                                            If ReceivedReplyToEmailAddress <> "" Then
                                                                                                                                If ReceivedReplyToDisplayName <> "" Then
                                                                                                                                    ' System.Web.Mail.MailMessage has no reply-to
                                                                                                                                    ' property, so Reply-To is added as a raw header.
                                                                                                                                    ' The value has the form "DisplayName <address>".
                                                                                                                                    CurrentMail.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    CurrentMail.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If
                                                                                                                            '
                                                                                                                            If ReceivedMessageSubject <> "" Then
                                                                                                                                CurrentMail.Subject = ReceivedMessageSubject
                                                                                                                            End If
                                                                                                                            ' The body is always sent as plain text. HTML markup
                                                                                                                            ' in the body is sent as literal characters.
                                                                                                                            CurrentMail.BodyFormat = System.Web.Mail.MailFormat.Text
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                CurrentMail.Priority = System.Web.Mail.MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                CurrentMail.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                CurrentMail.Priority = System.Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                CurrentMail.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            End If
                                                                                                                            '
                                                                                                                            ' Use SMTP Authentication (standard authentication).
                                                                                                                            ' Reference: http://support.microsoft.com/default.aspx?scid=kb;EN-US;q296614
                                                                                                                            ' To use the authentication, set the .Fields("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate") attribute to the value of 1 as shown below.
                                                                                                                            '
                                                                                                                            CurrentMail.Body = "" & vbCrLf & vbCrLf & ReceivedMessageBodyString & vbCrLf & vbCrLf
                                                                                                                            ' A value of 1 turns on SMTP basic authentication
                                                                                                                            ' using the username and password fields below.
                                                                                                                            ' These fields are set on this message only.
                                                                                                                            CurrentMail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "1")
                                                                                                                            CurrentMail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            CurrentMail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)
                                                                                                                            ' A value of true makes the connection to the SMTP
                                                                                                                            ' server use SSL. It works together with the port
                                                                                                                            ' set below.
                                                                                                                            CurrentMail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpusessl", "true")
                                                                                                                            ' The port is fixed at 443 for every message, so the
                                                                                                                            ' SMTP server must accept SSL connections on 443. To
                                                                                                                            ' use another port, change only this value.
                                                                                                                            CurrentMail.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", "443")  'default is 25 but Google's Gmail uses 465 for SSL
                                                                                                                            '
                                                                                                                            ' Attach files if any were supplied. If the attachment list is nothing, no
                                                                                                                            ' attachments are used.
                                                                                                                            '
                                                                                                                            ' Note: an attachment item may be a path like C:\tests\boop.txt. If extra information is added
                                                                                                                            ' to item (like ;FileNameToSaveAs=blank.txt), then it will not work as an attachment
                                                                                                                            ' at this time since it is not a valid path.
                                                                                                                            '
                                                                                                                            Dim ContinueBoolean As Boolean = False
                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then
                                                                                                                                    Dim counter As Integer = 0
                                                                                                                                    Dim AttachmentDataError As Boolean = False
                                                                                                                                    '
                                                                                                                                    For counter = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                                        '
                                                                                                                                        ' Check values and add attachment if found
                                                                                                                                        '
                                                                                                                                        If ReceivedAttachmentsArrayList(counter) <> Nothing Then
                                                                                                                                            If ReceivedAttachmentsArrayList(counter) <> "" Then
                                                                                                                                                If IsFilePathValid(ReceivedAttachmentsArrayList(counter)) = True Then
                                                                                                                                                    If IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList(counter))) = True Then
                                                                                                                                                        If DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList(counter)) = True Then
                                                                                                                                                            Try
                                                                                                                                                                ' The MailAttachment constructor can throw even
                                                                                                                                                                ' after the existence check, for example if the file
                                                                                                                                                                ' is removed in between. The error is recorded for
                                                                                                                                                                ' this item, the loop continues, and sending is
                                                                                                                                                                ' skipped.
                                                                                                                                                                CurrentMail.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList(counter)))
                                                                                                                                                            Catch ex As Exception
                                                                                                                                                                AttachmentDataError = True
                                                                                                                                                            End Try
                                                                                                                                                        Else
                                                                                                                                                            ' File does not exist
                                                                                                                                                            AttachmentDataError = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        '
                                                                                                                                                        ' End filename is invalid. If the file exists but no end filename or invalid characters are used for the end filename,
                                                                                                                                                        ' then these errors will ge detected here. An end filename is optional, but it must be filled with valid characters
                                                                                                                                                        ' if they will be added.
                                                                                                                                                        '
                                                                                                                                                        AttachmentDataError = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' Attachment Path to file is invalid
                                                                                                                                                    AttachmentDataError = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' Attachment path is blank
                                                                                                                                                AttachmentDataError = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' Attachment data not found (is nothing)
                                                                                                                                            AttachmentDataError = True
                                                                                                                                        End If
                                                                                                                                    Next
                                                                                                                                    ' One bad item blocks the send even if the other
                                                                                                                                    ' items were attached.
                                                                                                                                    If AttachmentDataError = True Then
                                                                                                                                        ContinueBoolean = False
                                                                                                                                    Else
                                                                                                                                        ContinueBoolean = True
                                                                                                                                    End If
                                                                                                                                Else
                                                                                                                                    ' Initial attachment list did not have any values
                                                                                                                                    ContinueBoolean = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' Attachments were not supplied, so no issues
                                                                                                                                ContinueBoolean = True
                                                                                                                            End If

                                                                                                                            ' When any attachment fails, this message object is
                                                                                                                            ' dropped with whatever attachments it already has,
                                                                                                                            ' and nothing reaches the server.
                                                                                                                            If ContinueBoolean = True Then
                                                                                                                                Try
                                                                                                                                    ' SmtpMail.SmtpServer is a Shared setting used by
                                                                                                                                    ' every sender in the process, so it is set
                                                                                                                                    ' immediately before Send, under a lock that every
                                                                                                                                    ' sender here takes, so that callers on other
                                                                                                                                    ' threads cannot change it in between.
                                                                                                                                    SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                                                        System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress
                                                                                                                                        ' Send raises an exception for connection, SSL,
                                                                                                                                        ' authentication or server refusal errors, and all
                                                                                                                                        ' of these give False. True means the server
                                                                                                                                        ' accepted the message, not that it was delivered.
                                                                                                                                        System.Web.Mail.SmtpMail.Send(CurrentMail)
                                                                                                                                    End SyncLock
                                                                                                                                    MessageSentBoolean = True
                                                                                                                                Catch ex As Exception
                                                                                                                                    MessageSentBoolean = False
                                                                                                                                End Try
                                                                                                                            Else
                                                                                                                                MessageSentBoolean = False
                                                                                                                            End If
                                                                                                                        Catch ex As Exception
                                                                                                                            MessageSentBoolean = False
                                                                                                                        End Try
                                                                                                                    Else
                                                                                                                        MessageSentBoolean = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    MessageSentBoolean = False
                                                                                                                End If
                                                                                                            Else
                                                                                                                MessageSentBoolean = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            MessageSentBoolean = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        MessageSentBoolean = False
                                                                                                    End If
                                                                                                Else
                                                                                                    MessageSentBoolean = False
                                                                                                End If
                                                                                            Else
                                                                                                MessageSentBoolean = False
                                                                                            End If
                                                                                        Else
                                                                                            MessageSentBoolean = False
                                                                                        End If
                                                                                    Else
                                                                                        MessageSentBoolean = False
                                                                                    End If
                                                                                Else
                                                                                    MessageSentBoolean = False
                                                                                End If
                                                                            Else
                                                                                MessageSentBoolean = False
                                                                            End If
                                                                        Else
                                                                            MessageSentBoolean = False
                                                                        End If
                                                                    Else
                                                                        MessageSentBoolean = False
                                                                    End If
                                                                Else
                                                                    MessageSentBoolean = False
                                                                End If
                                                            Else
                                                                MessageSentBoolean = False
                                                            End If
                                                        Else
                                                            MessageSentBoolean = False
                                                        End If
                                                    Else
                                                        MessageSentBoolean = False
                                                    End If
                                                Else
                                                    MessageSentBoolean = False
                                                End If
                                            Else
                                                MessageSentBoolean = False
                                            End If
                                        Else
                                            MessageSentBoolean = False
                                        End If
                                    Else
                                        MessageSentBoolean = False
                                    End If
                                Else
                                    MessageSentBoolean = False
                                End If
                            Else
                                MessageSentBoolean = False
                            End If
                        Else
                            MessageSentBoolean = False
                        End If
                    Else
                        MessageSentBoolean = False
                    End If
                Else
                    MessageSentBoolean = False
                End If
            Else
                MessageSentBoolean = False
            End If
        Else
            MessageSentBoolean = False
        End If
        '
        ' Return data
        '
        Return MessageSentBoolean
        '
    End Function


End Class
