Imports System.IO
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports System.Security.Cryptography

Partial Module CommandLineSMTP

    'SEND AUTHENTICATED HTML EMAIL USING NTLM CLSMTPSendAuthenticatedHTMLEmailUsingNTLM
    Private Function CLSMTPSendAuthenticatedHTMLEmailUsingNTLMToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K_UsingUsername_L_AndPassword_M(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, ByVal ReceivedAttachmentsArrayList As ArrayList, ByVal ReceivedUsername As String, ByVal ReceivedPassword As String) As Boolean

        'DECLARE FUNCTION BOOLEAN
        Dim EmailSent As Boolean = False

        'CHECK ALL PARAMETERS ARE AS EXPECTED
        If ReceivedToEmailAddress <> Nothing Then
            ' IN VB A STRING COMPARED WITH <> NOTHING IS TREATED AS "", SO THE LINE ABOVE ALREADY
            ' REJECTS BOTH NULL AND EMPTY. EVERY CHECK IN THIS CHAIN MUST PASS OR THE FUNCTION
            ' RETURNS FALSE WITHOUT SENDING.
            If ReceivedToEmailAddress <> "" Then
                ' THE RECIPIENT ADDRESS REACHES ISEMAILADDRESSVALID ONLY AFTER THE NULL AND EMPTY
                ' TESTS ABOVE HAVE PASSED, AND ONLY A RESULT OF TRUE LETS THE CHAIN GO ON. ANY
                ' OTHER RESULT DROPS TO THE MATCHING ELSE NEAR THE END OF THE FUNCTION, WHICH SETS
                ' THE RESULT TO FALSE AND SKIPS EVERY LATER CHECK.
                If GlobalLibraryDLL.IsEmailAddressValid(ReceivedToEmailAddress) = True Then
                    ' DISPLAY NAMES USE ISNOT NOTHING RATHER THAN = NOTHING. A NULL NAME IS
                    ' REJECTED, BUT AN EMPTY NAME IS ALLOWED AND MEANS THE BARE ADDRESS IS USED.
                    If ReceivedToDisplayName IsNot Nothing Then
                        ' OR DOES NOT SHORT CIRCUIT, SO ISFORENAMESURNAMEVALID IS CALLED EVEN WHEN
                        ' THE NAME IS EMPTY. AN EMPTY NAME PASSES WHATEVER IT RETURNS.
                        If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedToDisplayName) = True Or ReceivedToDisplayName = "" Then
                            ' THE SENDER ADDRESS GOES THROUGH THE SAME THREE STEPS AS THE
                            ' RECIPIENT ADDRESS: NOT NULL, NOT EMPTY, THEN ACCEPTED BY
                            ' ISEMAILADDRESSVALID. UNLIKE THE REPLY-TO ADDRESS FURTHER DOWN, THE
                            ' SENDER MAY NOT BE EMPTY, BECAUSE IT ALWAYS FILLS THE FROM FIELD.
                            If ReceivedFromEmailAddress <> Nothing Then
                                If ReceivedFromEmailAddress <> "" Then
                                    ' THE SENDER ADDRESS THAT PASSES HERE IS LATER WRITTEN TO THE
                                    ' FROM FIELD EXACTLY AS PASSED IN. NOTHING IN THIS FUNCTION
                                    ' TRIMS OR CHANGES IT.
                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedFromEmailAddress) = True Then
                                        ' THE SENDER DISPLAY NAME FOLLOWS THE SAME RULE AS THE
                                        ' RECIPIENT NAME. A NULL NAME ENDS THE CHAIN, WHILE AN
                                        ' EMPTY NAME LATER MAKES THE FROM FIELD THE BARE SENDER
                                        ' ADDRESS.
                                        If ReceivedFromDisplayName IsNot Nothing Then
                                            ' A NAME MADE ONLY OF SPACES IS NOT EQUAL TO AN EMPTY
                                            ' STRING, SO IT PASSES ONLY IF ISFORENAMESURNAMEVALID
                                            ' ACCEPTS IT. IF IT IS ACCEPTED, IT IS USED UNTRIMMED
                                            ' IN THE FROM FIELD.
                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedFromDisplayName) = True Or ReceivedFromDisplayName = "" Then
                                                ' THE REPLY-TO ADDRESS MAY BE EMPTY BUT NOT NULL.
                                                ' WHEN IT IS EMPTY NO REPLY-TO HEADER IS ADDED.
                                                If ReceivedReplyToEmailAddress IsNot Nothing Then
                                                    ' THE REPLY-TO ADDRESS IS THE ONLY ADDRESS THAT MAY
                                                    ' BE EMPTY. A NON EMPTY VALUE MUST BE ACCEPTED BY
                                                    ' ISEMAILADDRESSVALID. AN EMPTY VALUE IS STILL
                                                    ' PASSED TO THAT CALL, BUT IT GETS THROUGH WHATEVER
                                                    ' THE CALL RETURNS.
                                                    If GlobalLibraryDLL.IsEmailAddressValid(ReceivedReplyToEmailAddress) = True Or ReceivedReplyToEmailAddress = "" Then
                                                        ' THE REPLY-TO NAME MUST STILL BE NON NULL AND VALID
                                                        ' OR EMPTY, EVEN WHEN THE REPLY-TO ADDRESS IS EMPTY
                                                        ' AND THE NAME WILL NOT BE USED.
                                                        If ReceivedReplyToDisplayName IsNot Nothing Then
                                                            ' FOR EXAMPLE, AN EMPTY REPLY-TO ADDRESS WITH THE
                                                            ' NAME "SALES TEAM" STILL RUNS THIS CHECK. IF THE
                                                            ' NAME IS ACCEPTED, THE MESSAGE IS SENT WITH NO
                                                            ' REPLY-TO HEADER AT ALL.
                                                            If GlobalLibraryDLL.IsForenameSurnameValid(ReceivedReplyToDisplayName) = True Or ReceivedReplyToDisplayName = "" Then
                                                                ' THE SUBJECT MAY BE EMPTY BUT NOT NULL. AN EMPTY
                                                                ' SUBJECT LEAVES THE MESSAGE SUBJECT UNSET.
                                                                If ReceivedMessageSubject IsNot Nothing Then
                                                                    ' UNLIKE THE SUBJECT, THE BODY MUST BE NON EMPTY.
                                                                    If ReceivedMessageBodyString <> Nothing Then
                                                                        ' THE BODY IS TESTED ONLY FOR NULL AND EMPTY, NOT
                                                                        ' FOR WHAT IT HOLDS. A BODY OF ONE SPACE PASSES, AND
                                                                        ' NOTHING CHECKS THAT THE TEXT IS HTML, EVEN THOUGH
                                                                        ' IT IS LATER SENT AS AN HTML BODY.
                                                                        If ReceivedMessageBodyString <> "" Then
                                                                            ' IMPORTANCE IS REQUIRED. A NULL OR EMPTY VALUE IS
                                                                            ' NOT TREATED AS NORMAL; IT MAKES THE FUNCTION
                                                                            ' RETURN FALSE.
                                                                            If ReceivedImportance <> Nothing Then
                                                                                ' AN IMPORTANCE MADE ONLY OF SPACES PASSES THIS
                                                                                ' EMPTY TEST. IT THEN TRIMS TO AN EMPTY STRING AND
                                                                                ' FAILS THE LOW, NORMAL OR HIGH TEST THAT FOLLOWS.
                                                                                If ReceivedImportance <> "" Then
                                                                                    ' IMPORTANCE IS TRIMMED AND LOWER CASED BEFORE
                                                                                    ' COMPARING, SO " High " IS ACCEPTED. ONLY LOW,
                                                                                    ' NORMAL AND HIGH PASS.
                                                                                    If ReceivedImportance.Trim.ToLower = "low" Or ReceivedImportance.Trim.ToLower = "normal" Or ReceivedImportance.Trim.ToLower = "high" Then
                                                                                        ' THE SERVER ADDRESS IS ONLY CHECKED FOR NULL OR
                                                                                        ' EMPTY. ITS FORMAT IS NOT CHECKED HERE.
                                                                                        If ReceivedSMTPServerAddress <> Nothing Then
                                                                                            ' THE SERVER STRING IS LATER ASSIGNED UNCHANGED TO
                                                                                            ' SMTPMAIL.SMTPSERVER. THAT IS A SHARED PROPERTY, SO
                                                                                            ' EACH CALL OVERWRITES THE SERVER USED BY ANY LATER
                                                                                            ' SEND IN THE SAME PROCESS. EVERY CHECK AFTER THIS
                                                                                            ' POINT CONCERNS ATTACHMENTS OR CREDENTIALS.
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                'DECLARE BOOLEAN
                                                                                                Dim AllAttachmentsAreValid As Boolean = False

                                                                                                'CHECK ALL ATTACHMENTS ARE AS EXPECTED
                                                                                                If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                    ' THE ATTACHMENT LIST HAS THREE STATES. NOTHING
                                                                                                    ' MEANS SEND WITHOUT ATTACHMENTS. A LIST WITH ITEMS
                                                                                                    ' MEANS EVERY ITEM MUST PASS FIVE CHECKS. A NON NULL
                                                                                                    ' LIST WITH ZERO ITEMS IS REJECTED.
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                        'CREATE COUNTER
                                                                                                        Dim CounterA As Integer = 0

                                                                                                        'DECLARE BOOLEAN
                                                                                                        Dim AtLeastOneOfTheSelectedAttachmentsIsInvalid As Boolean = False

                                                                                                        ' THE LOOP DOES NOT STOP AT THE FIRST BAD ITEM.
                                                                                                        ' EVERY ENTRY IS CHECKED AND ANY SINGLE FAILURE
                                                                                                        ' MAKES THE WHOLE LIST INVALID. EACH ITEM MUST BE A
                                                                                                        ' FULL FILE PATH.
                                                                                                        For CounterA = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                            ' ITEMS COME OUT OF THE ARRAYLIST AS OBJECT, SO THIS
                                                                                                            ' COMPARISON WITH NOTHING IS LATE BOUND. THE LIBRARY
                                                                                                            ' CALLS BELOW RECEIVE THE ITEM WITH NO EXPLICIT
                                                                                                            ' CAST. A NULL ENTRY SETS THE FAILURE FLAG AND THE
                                                                                                            ' LOOP MOVES ON TO THE NEXT INDEX.
                                                                                                            If ReceivedAttachmentsArrayList.Item(CounterA) <> Nothing Then
                                                                                                                ' AN EMPTY STRING ENTRY IS REJECTED HERE, BEFORE ANY
                                                                                                                ' OF THE PATH CHECKS RUN FOR IT.
                                                                                                                If ReceivedAttachmentsArrayList.Item(CounterA) <> "" Then
                                                                                                                    ' THE WHOLE PATH MUST BE ACCEPTED BY ISFILEPATHVALID
                                                                                                                    ' BEFORE THE FILE NAME IS SPLIT OFF IT BELOW.
                                                                                                                    ' GETENDFILENAMEFROMCOMPLETEFILEPATH THEREFORE ONLY
                                                                                                                    ' SEES PATHS THAT PASSED THIS TEST.
                                                                                                                    If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(CounterA)) = True Then
                                                                                                                        ' THE FILE NAME TAKEN FROM THE END OF THE PATH IS
                                                                                                                        ' CHECKED ON ITS OWN, AS WELL AS THE WHOLE PATH
                                                                                                                        ' ABOVE.
                                                                                                                        If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(CounterA))) = True Then
                                                                                                                            ' THE EXISTENCE TEST IS THE LAST OF THE FIVE CHECKS.
                                                                                                                            ' WHEN IT PASSES, THE BRANCH IS EMPTY: NOTHING IS
                                                                                                                            ' RECORDED AND THE FLAG KEEPS WHATEVER VALUE THE
                                                                                                                            ' EARLIER ITEMS GAVE IT.
                                                                                                                            If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(CounterA)) = True Then

                                                                                                                            Else
                                                                                                                                ' THE FILE WAS NOT FOUND. INSIDE THE LOOP THE FLAG
                                                                                                                                ' IS ONLY EVER SET TO TRUE, NEVER BACK TO FALSE. SO
                                                                                                                                ' IF THE FILE AT INDEX 0 IS MISSING, THAT FAILURE
                                                                                                                                ' STAYS RECORDED EVEN WHEN INDEXES 1 AND 2 ARE FINE.
                                                                                                                                AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                            End If
                                                                                                                        Else
                                                                                                                            ' THE FILE NAME TAKEN FROM THE END OF THE PATH
                                                                                                                            ' FAILED ISFILENAMEVALID, EVEN THOUGH THE WHOLE PATH
                                                                                                                            ' PASSED ISFILEPATHVALID. THE EXISTENCE CHECK IS
                                                                                                                            ' SKIPPED FOR THIS ITEM.
                                                                                                                            AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                        End If
                                                                                                                    Else
                                                                                                                        ' THE WHOLE PATH FAILED ISFILEPATHVALID, SO THE FILE
                                                                                                                        ' NAME AND EXISTENCE CHECKS ARE BOTH SKIPPED FOR
                                                                                                                        ' THIS ITEM.
                                                                                                                        AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' THE ENTRY WAS AN EMPTY STRING.
                                                                                                                    AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' THE ENTRY WAS NULL.
                                                                                                                AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                            End If
                                                                                                        Next CounterA

                                                                                                        ' THE FLAG BECOMES THE RESULT ONLY AFTER EVERY ITEM
                                                                                                        ' HAS BEEN VISITED. FOR EXAMPLE, WITH THREE PATHS
                                                                                                        ' WHERE ONLY THE SECOND IS MISSING, THE LOOP STILL
                                                                                                        ' CHECKS THE THIRD, THE FLAG ENDS AS TRUE, AND
                                                                                                        ' ALLATTACHMENTSAREVALID BECOMES FALSE.
                                                                                                        If AtLeastOneOfTheSelectedAttachmentsIsInvalid = True Then
                                                                                                            AllAttachmentsAreValid = False
                                                                                                        Else
                                                                                                            ' EVERY ITEM PASSED ALL FIVE CHECKS. THE SAME LIST
                                                                                                            ' IS WALKED AGAIN LATER, WHEN THE FILES ARE ACTUALLY
                                                                                                            ' ATTACHED TO THE MESSAGE.
                                                                                                            AllAttachmentsAreValid = True
                                                                                                        End If

                                                                                                    Else
                                                                                                        ' AN EMPTY ARRAYLIST IS NOT THE SAME AS NO LIST. A
                                                                                                        ' CALLER WITH NO FILES TO SEND MUST PASS NOTHING.
                                                                                                        ' PASSING A NEW, EMPTY ARRAYLIST ENDS HERE AND THE
                                                                                                        ' FUNCTION RETURNS FALSE.
                                                                                                        AllAttachmentsAreValid = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' NOTHING COUNTS AS VALID. THE SECOND PASS LATER
                                                                                                    ' TAKES ITS OWN NOTHING BRANCH, SO THE MESSAGE IS
                                                                                                    ' SENT WITH NO ATTACHMENTS.
                                                                                                    AllAttachmentsAreValid = True
                                                                                                End If

                                                                                                ' ATTACHMENTS ARE CHECKED BEFORE THE USERNAME AND
                                                                                                ' PASSWORD. A BAD FILE RETURNS FALSE EVEN WHEN THE
                                                                                                ' CREDENTIALS ARE ALSO MISSING.
                                                                                                If AllAttachmentsAreValid = True Then
                                                                                                    ' THE USERNAME IS REQUIRED BECAUSE IT IS WRITTEN TO
                                                                                                    ' THE CDO SENDUSERNAME FIELD. NO PATH THROUGH THIS
                                                                                                    ' FUNCTION SENDS WITHOUT A USERNAME AND PASSWORD.
                                                                                                    If ReceivedUsername <> Nothing Then
                                                                                                        If ReceivedUsername <> "" Then
                                                                                                            ' THE USERNAME MAY NOT CONTAIN A SPACE, TAB, CR OR
                                                                                                            ' LF ANYWHERE, NOT ONLY AT THE ENDS. OTHER
                                                                                                            ' WHITESPACE CHARACTERS ARE NOT CHECKED. THE
                                                                                                            ' PASSWORD BELOW HAS NO SUCH LIMIT AND ONLY HAS TO
                                                                                                            ' BE NON EMPTY.
                                                                                                            If ReceivedUsername.IndexOf(" ") = -1 And ReceivedUsername.IndexOf(vbTab) = -1 And ReceivedUsername.IndexOf(vbCrLf) = -1 And ReceivedUsername.IndexOf(vbCr) = -1 And ReceivedUsername.IndexOf(vbLf) = -1 Then
                                                                                                                ' A PASSWORD OF ONE SPACE PASSES BOTH OF ITS TESTS
                                                                                                                ' AND IS HANDED TO CDO AS IT IS, BECAUSE NOTHING
                                                                                                                ' HERE TRIMS IT.
                                                                                                                If ReceivedPassword <> Nothing Then
                                                                                                                    If ReceivedPassword <> "" Then
                                                                                                                        ' THIS OUTER TRY COVERS BUILDING THE MESSAGE, THE
                                                                                                                        ' SECOND ATTACHMENT PASS AND THE SEND. AN EXCEPTION
                                                                                                                        ' WHILE THE MESSAGE IS BEING BUILT REACHES ITS OWN
                                                                                                                        ' CATCH AND RETURNS FALSE WITHOUT SETTING
                                                                                                                        ' GLOBALSERVERRESPONSESTRING. ONLY THE INNER TRY
                                                                                                                        ' AROUND THE SEND WRITES THAT TEXT.
                                                                                                                        Try

                                                                                                                            'STORE ASP MAIL MESSAGE DETAILS IN EMAIL OBJECT
                                                                                                                            Dim NewMailMessageObject As New System.Web.Mail.MailMessage

                                                                                                                            ' THE TO FIELD IS ONE STRING. WITH A NAME OF "SALES
                                                                                                                            ' TEAM", THE VALUE IS SALES TEAM, A SPACE, THEN THE
                                                                                                                            ' ADDRESS INSIDE ANGLE BRACKETS. THE NAME IS JOINED
                                                                                                                            ' AS GIVEN, WITH NO QUOTING OR ENCODING.
                                                                                                                            If Not ReceivedToDisplayName = "" Then
                                                                                                                                NewMailMessageObject.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                NewMailMessageObject.To = ReceivedToEmailAddress
                                                                                                                            End If

                                                                                                                            ' THE FROM FIELD IS BUILT THE SAME WAY AS THE TO
                                                                                                                            ' FIELD: THE NAME, THEN THE ADDRESS IN ANGLE
                                                                                                                            ' BRACKETS, OR THE BARE ADDRESS WHEN THE NAME IS
                                                                                                                            ' EMPTY.
                                                                                                                            If Not ReceivedFromDisplayName = "" Then
                                                                                                                                NewMailMessageObject.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"
                                                                                                                            Else
                                                                                                                                NewMailMessageObject.From = ReceivedFromEmailAddress
                                                                                                                            End If

                                                                                                                            ' A REPLY-TO DISPLAY NAME WITHOUT A REPLY-TO ADDRESS
                                                                                                                            ' IS IGNORED.
                                                                                                                            If Not ReceivedReplyToEmailAddress = "" Then
                                                                                                                                ' REPLY-TO IS WRITTEN AS A RAW HEADER THROUGH THE
                                                                                                                                ' HEADERS COLLECTION. IT USES THE SAME NAME AND
                                                                                                                                ' ANGLE BRACKET FORMAT AS THE TO AND FROM FIELDS.
                                                                                                                                If Not ReceivedReplyToDisplayName = "" Then
                                                                                                                                    NewMailMessageObject.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")
                                                                                                                                Else
                                                                                                                                    ' THE REPLY-TO NAME IS EMPTY, SO THE HEADER VALUE IS
                                                                                                                                    ' THE BARE ADDRESS WITH NO BRACKETS.
                                                                                                                                    NewMailMessageObject.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)
                                                                                                                                End If
                                                                                                                            End If

                                                                                                                            ' EVERY MESSAGE CARRIES THIS FIXED X-MAILER HEADER.
                                                                                                                            NewMailMessageObject.Headers.Add("X-Mailer", "Command Line SMTP - www.mailtool.example")

                                                                                                                            ' WHEN THE SUBJECT IS EMPTY THE MAILMESSAGE DEFAULT
                                                                                                                            ' IS KEPT.
                                                                                                                            If Not ReceivedMessageSubject = "" Then
                                                                                                                                ' THE SUBJECT IS ASSIGNED UNTRIMMED. A SUBJECT MADE
                                                                                                                                ' ONLY OF SPACES IS NOT EMPTY, SO IT IS SET AS
                                                                                                                                ' GIVEN.
                                                                                                                                NewMailMessageObject.Subject = ReceivedMessageSubject
                                                                                                                            End If

                                                                                                                            'INPUT HTML EMAIL FORMAT
                                                                                                                            NewMailMessageObject.BodyFormat = System.Web.Mail.MailFormat.Html

                                                                                                                            ' THE SAME TRIMMED, LOWER CASED VALUE THAT WAS
                                                                                                                            ' CHECKED EARLIER PICKS THE PRIORITY. FOR EXAMPLE, "
                                                                                                                            ' HIGH " TRIMS TO "HIGH", LOWERS TO "high" AND
                                                                                                                            ' SELECTS MAILPRIORITY.HIGH.
                                                                                                                            If ReceivedImportance.Trim.ToLower = "low" Then
                                                                                                                                NewMailMessageObject.Priority = System.Web.Mail.MailPriority.Low
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "normal" Then
                                                                                                                                NewMailMessageObject.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            ElseIf ReceivedImportance.Trim.ToLower = "high" Then
                                                                                                                                NewMailMessageObject.Priority = System.Web.Mail.MailPriority.High
                                                                                                                            Else
                                                                                                                                NewMailMessageObject.Priority = System.Web.Mail.MailPriority.Normal
                                                                                                                            End If

                                                                                                                            ' THE BODY IS WRAPPED IN TWO NEWLINES ON EACH SIDE.
                                                                                                                            ' FOR EXAMPLE "<P>HI</P>" BECOMES CRLF CRLF
                                                                                                                            ' "<P>HI</P>" CRLF CRLF. IN AN HTML BODY THIS EXTRA
                                                                                                                            ' WHITESPACE DOES NOT CHANGE WHAT IS SHOWN.
                                                                                                                            NewMailMessageObject.Body = vbNewLine & vbNewLine & ReceivedMessageBodyString & vbNewLine & vbNewLine

                                                                                                                            ' IN CDO THE SMTPAUTHENTICATE VALUE 2 SELECTS NTLM
                                                                                                                            ' AUTHENTICATION (0 IS ANONYMOUS AND 1 IS BASIC).
                                                                                                                            ' THE VALUE IS PASSED AS THE STRING "2".
                                                                                                                            NewMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", "2")
                                                                                                                            ' THE USERNAME IS STORED AS THE CDO SENDUSERNAME
                                                                                                                            ' FIELD. THESE FIELDS ARE ONLY RECORDED ON THE
                                                                                                                            ' MESSAGE HERE AND ARE ACTED ON WHEN SMTPMAIL.SEND
                                                                                                                            ' RUNS, SO A FAILED LOGIN SHOWS UP IN THE SEND TRY
                                                                                                                            ' BELOW.
                                                                                                                            NewMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", ReceivedUsername)
                                                                                                                            ' THE PASSWORD IS STORED, AS GIVEN, IN THE MESSAGE'S
                                                                                                                            ' FIELDS COLLECTION. WITH SMTPAUTHENTICATE AND
                                                                                                                            ' SENDUSERNAME IT MAKES UP THE THREE AUTHENTICATION
                                                                                                                            ' FIELDS SET ON EVERY MESSAGE THIS FUNCTION SENDS.
                                                                                                                            NewMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", ReceivedPassword)

                                                                                                                            'DECLARE FUNCTION BOOLEAN
                                                                                                                            Dim AttachmentsAreAllAdded As Boolean = False

                                                                                                                            'CHECK ALL ATTACHMENTS ARE AS EXPECTED
                                                                                                                            If ReceivedAttachmentsArrayList IsNot Nothing Then
                                                                                                                                ' THE SECOND PASS RUNS ONLY AFTER THE FIRST PASS HAS
                                                                                                                                ' ACCEPTED THE LIST, SO HERE THE LIST IS EITHER
                                                                                                                                ' NOTHING OR HOLDS AT LEAST ONE ITEM. THE FLAG
                                                                                                                                ' DECLARED BELOW IS A NEW LOCAL THAT STARTS AT FALSE
                                                                                                                                ' AND IS SEPARATE FROM THE FIRST PASS FLAG.
                                                                                                                                If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                                                    'CREATE COUNTER
                                                                                                                                    Dim CounterB As Integer = 0

                                                                                                                                    'DECLARE BOOLEAN
                                                                                                                                    Dim AtLeastOneOfTheSelectedAttachmentsIsInvalid As Boolean = False

                                                                                                                                    ' THE SAME FIVE CHECKS AS THE FIRST PASS ARE
                                                                                                                                    ' REPEATED JUST BEFORE EACH FILE IS ATTACHED. A FILE
                                                                                                                                    ' THAT PASSED EARLIER BUT HAS SINCE GONE OR CHANGED
                                                                                                                                    ' PATH IS CAUGHT HERE INSTEAD OF DURING THE SEND.
                                                                                                                                    For CounterB = 0 To ReceivedAttachmentsArrayList.Count - 1
                                                                                                                                        ' THIS IS THE SAME LATE BOUND NULL TEST ON THE
                                                                                                                                        ' OBJECT ITEM AS IN THE FIRST PASS.
                                                                                                                                        If ReceivedAttachmentsArrayList.Item(CounterB) <> Nothing Then
                                                                                                                                            If ReceivedAttachmentsArrayList.Item(CounterB) <> "" Then
                                                                                                                                                ' THE WHOLE PATH IS CHECKED AGAIN BEFORE ANY ATTEMPT
                                                                                                                                                ' IS MADE TO ATTACH IT.
                                                                                                                                                If GlobalLibraryDLL.IsFilePathValid(ReceivedAttachmentsArrayList.Item(CounterB)) = True Then
                                                                                                                                                    ' THE FILE NAME PART IS SPLIT OFF AND CHECKED AGAIN,
                                                                                                                                                    ' IN THE SAME ORDER AS THE FIRST PASS.
                                                                                                                                                    If GlobalLibraryDLL.IsFilenameValid(GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(CounterB))) = True Then
                                                                                                                                                        ' THE FILE MUST STILL EXIST AT THIS MOMENT. ONLY
                                                                                                                                                        ' THEN IS IT WRAPPED IN A MAILATTACHMENT AND ADDED,
                                                                                                                                                        ' INSIDE ITS OWN TRY.
                                                                                                                                                        If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(CounterB)) = True Then

                                                                                                                                                            'THE NEXT STATEMENT KEEPS THE APPLICATION FROM CRASHING WITH AN ERROR
                                                                                                                                                            'IF THE FTS SERVICE GOES OFFLINE POST EXECUTE OF CHECKINGTHAT THE FILE EXISTS AT ITS LOCATION
                                                                                                                                                            Try

                                                                                                                                                                ' IF THE MAILATTACHMENT CONSTRUCTOR OR THE ADD
                                                                                                                                                                ' THROWS, THE ERROR IS CAUGHT AND ONLY MARKS THE SET
                                                                                                                                                                ' AS FAILED. THE LOOP THEN GOES ON WITH THE
                                                                                                                                                                ' REMAINING ITEMS. A FILE REMOVED BETWEEN THE CHECK
                                                                                                                                                                ' ON THE LINE ABOVE AND THIS LINE ENDS HERE.
                                                                                                                                                                NewMailMessageObject.Attachments.Add(New System.Web.Mail.MailAttachment(ReceivedAttachmentsArrayList.Item(CounterB)))

                                                                                                                                                            Catch ExceptionObject As Exception

                                                                                                                                                                'SET LOCALLY SCOPED BOOLEAN TO BE EQUAL TO TRUE AS A FILE GOES MISSING
                                                                                                                                                                AtLeastOneOfTheSelectedAttachmentsIsInvalid = True

                                                                                                                                                            End Try


                                                                                                                                                        Else
                                                                                                                                                            ' THE FILE WAS NOT FOUND ON THE SECOND PASS, FOR
                                                                                                                                                            ' EXAMPLE BECAUSE IT WAS DELETED AFTER THE FIRST
                                                                                                                                                            ' PASS. ATTACHMENTS ALREADY ADDED FOR EARLIER ITEMS
                                                                                                                                                            ' STAY ON THE MESSAGE OBJECT BUT ARE NEVER SENT.
                                                                                                                                                            AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                                                        End If
                                                                                                                                                    Else
                                                                                                                                                        ' THE FILE NAME PART NO LONGER PASSES
                                                                                                                                                        ' ISFILENAMEVALID, SO THIS ITEM IS NOT ATTACHED.
                                                                                                                                                        AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                                                    End If
                                                                                                                                                Else
                                                                                                                                                    ' THE WHOLE PATH NO LONGER PASSES ISFILEPATHVALID,
                                                                                                                                                    ' SO THIS ITEM IS NOT ATTACHED.
                                                                                                                                                    AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                                                End If
                                                                                                                                            Else
                                                                                                                                                ' THE ENTRY IS AN EMPTY STRING ON THE SECOND PASS.
                                                                                                                                                AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                                            End If
                                                                                                                                        Else
                                                                                                                                            ' THE ENTRY IS NULL ON THE SECOND PASS.
                                                                                                                                            AtLeastOneOfTheSelectedAttachmentsIsInvalid = True
                                                                                                                                        End If
                                                                                                                                    Next CounterB

                                                                                                                                    ' ONE FAILED ATTACHMENT MEANS NOTHING IS SENT. THE
                                                                                                                                    ' PARTLY BUILT MESSAGE IS DROPPED AND THE FUNCTION
                                                                                                                                    ' RETURNS FALSE.
                                                                                                                                    If AtLeastOneOfTheSelectedAttachmentsIsInvalid = True Then
                                                                                                                                        AttachmentsAreAllAdded = False
                                                                                                                                    Else
                                                                                                                                        ' EVERY ITEM PASSED THE CHECKS AND WAS ADDED WITHOUT
                                                                                                                                        ' AN EXCEPTION. THE MESSAGE NOW HOLDS ONE
                                                                                                                                        ' MAILATTACHMENT FOR EACH LIST ENTRY, IN LIST ORDER.
                                                                                                                                        AttachmentsAreAllAdded = True
                                                                                                                                    End If

                                                                                                                                Else
                                                                                                                                    AttachmentsAreAllAdded = False
                                                                                                                                End If
                                                                                                                            Else
                                                                                                                                ' NOTHING MEANS NO ATTACHMENTS. THAT COUNTS AS ALL
                                                                                                                                ' ADDED, SO THE SEND GOES AHEAD.
                                                                                                                                AttachmentsAreAllAdded = True
                                                                                                                            End If

                                                                                                                            'IF ALL ATTACHMENTS HAVE BEEN ADDED
                                                                                                                            If AttachmentsAreAllAdded = True Then

                                                                                                                                'TRAP ERRORS
                                                                                                                                Try

                                                                                                                                    'IF THE EMAIL PORT NUMBER IS KNOWN TO BE ONE OF: 26; 443; 465; 587; 2525
                                                                                                                                    'THEN MANUALLY ADD THIS AS THE PORT NUMBER
                                                                                                                                    If GlobalCommandLineSMTPPortNumber.ToString.ToLower = "26" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "443" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "465" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "587" Or GlobalCommandLineSMTPPortNumber.ToString.ToLower = "2525" Then
                                                                                                                                        ' ONLY 26, 443, 465, 587 AND 2525 ARE WRITTEN TO THE
                                                                                                                                        ' MESSAGE. ANY OTHER VALUE, INCLUDING 25 AND THE
                                                                                                                                        ' INTEGER DEFAULT OF 0, ADDS NO PORT FIELD, SO THE
                                                                                                                                        ' CDO DEFAULT PORT IS USED. FOR EXAMPLE 587 IS ADDED
                                                                                                                                        ' AS THE STRING "587". TOLOWER HAS NO EFFECT ON
                                                                                                                                        ' DIGITS.
                                                                                                                                        NewMailMessageObject.Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpserverport", GlobalCommandLineSMTPPortNumber.ToString.ToLower)
                                                                                                                                    End If

                                                                                                                                    'SET SMTP SERVER
                                                                                                                                    System.Web.Mail.SmtpMail.SmtpServer = ReceivedSMTPServerAddress

                                                                                                                                    'SEND EMAIL
                                                                                                                                    System.Web.Mail.SmtpMail.Send(NewMailMessageObject)

                                                                                                                                    'SET FUNCTION TO TRUE
                                                                                                                                    EmailSent = True

                                                                                                                                Catch ExceptionObject As Exception

                                                                                                                                    'RETURN SERVER RESPONSE FOR DEBUG
                                                                                                                                    If Not ExceptionObject.Message.ToString = Nothing Then
                                                                                                                                        ' THE EXCEPTION MESSAGE IS TESTED FOR NULL AND THEN
                                                                                                                                        ' FOR EMPTY, AND ONLY A NON EMPTY MESSAGE IS QUOTED.
                                                                                                                                        ' GLOBALSERVERRESPONSESTRING IS THE ONLY PLACE THIS
                                                                                                                                        ' FUNCTION LEAVES ANY DETAIL OF A FAILURE, BECAUSE
                                                                                                                                        ' ITS RETURN VALUE IS ONLY TRUE OR FALSE.
                                                                                                                                        If Not ExceptionObject.Message.ToString = "" Then
                                                                                                                                            ' THE STORED TEXT IS "Unable to send email.", A
                                                                                                                                            ' BLANK LINE, "The SMTP response was...", A BLANK
                                                                                                                                            ' LINE, THEN THE EXCEPTION MESSAGE AND A FINAL
                                                                                                                                            ' NEWLINE.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbNewLine & vbNewLine & "The SMTP response was..." & vbNewLine & vbNewLine & ExceptionObject.Message.ToString & vbNewLine
                                                                                                                                        Else
                                                                                                                                            ' AN EMPTY EXCEPTION MESSAGE GIVES THE SHORTER TEXT:
                                                                                                                                            ' "UNABLE TO SEND EMAIL.", A BLANK LINE, THEN "THERE
                                                                                                                                            ' WAS NO SMTP RESPONSE." AND A NEWLINE.
                                                                                                                                            GlobalServerResponseString = "Unable to send email." & vbNewLine & vbNewLine & "There was no SMTP response." & vbNewLine
                                                                                                                                        End If
                                                                                                                                    Else
                                                                                                                                        ' THIS IS THE SAME TEXT AS THE EMPTY CASE, SO THE
                                                                                                                                        ' STORED STRING CANNOT TELL A NULL MESSAGE FROM AN
                                                                                                                                        ' EMPTY ONE. ON A SUCCESSFUL SEND NEITHER TEXT IS
                                                                                                                                        ' WRITTEN, AND GLOBALSERVERRESPONSESTRING KEEPS
                                                                                                                                        ' WHATEVER IT HELD BEFORE THIS CALL.
                                                                                                                                        GlobalServerResponseString = "Unable to send email." & vbNewLine & vbNewLine & "There was no SMTP response." & vbNewLine
                                                                                                                                    End If

                                                                                                                                    'SET FUNCTION TO FALSE
                                                                                                                                    EmailSent = False
                                                                                                                                End Try
                                                                                                                            Else
                                                                                                                                ' AN ATTACHMENT FAILURE IN THE SECOND PASS RETURNS
                                                                                                                                ' FALSE WITHOUT SETTING GLOBALSERVERRESPONSESTRING.
                                                                                                                                EmailSent = False
                                                                                                                            End If
                                                                                                                        Catch ExceptionObject As Exception
                                                                                                                            ' THIS IS REACHED FOR AN EXCEPTION THROWN WHILE THE
                                                                                                                            ' MESSAGE OR ITS HEADERS AND FIELDS ARE BEING BUILT,
                                                                                                                            ' OUTSIDE THE INNER TRY BLOCKS. THE MESSAGE IS
                                                                                                                            ' DROPPED AND NO RESPONSE TEXT IS STORED.
                                                                                                                            EmailSent = False
                                                                                                                        End Try
                                                                                                                    Else
                                                                                                                        ' THE PASSWORD WAS EMPTY.
                                                                                                                        EmailSent = False
                                                                                                                    End If
                                                                                                                Else
                                                                                                                    ' THE PASSWORD WAS NULL.
                                                                                                                    EmailSent = False
                                                                                                                End If
                                                                                                            Else
                                                                                                                ' THE USERNAME HELD A SPACE, TAB, CR OR LF. FOR
                                                                                                                ' EXAMPLE, "user1 " WITH A TRAILING SPACE ENDS HERE,
                                                                                                                ' BECAUSE NOTHING TRIMS THE USERNAME BEFORE THE
                                                                                                                ' TEST.
                                                                                                                EmailSent = False
                                                                                                            End If
                                                                                                        Else
                                                                                                            ' THE USERNAME WAS EMPTY.
                                                                                                            EmailSent = False
                                                                                                        End If
                                                                                                    Else
                                                                                                        ' THE USERNAME WAS NULL. THE ATTACHMENT CHECKS HAD
                                                                                                        ' ALREADY PASSED WHEN THIS WAS FOUND.
                                                                                                        EmailSent = False
                                                                                                    End If
                                                                                                Else
                                                                                                    ' REACHED WHEN ANY ATTACHMENT FAILED THE FIRST PASS
                                                                                                    ' OR THE LIST WAS EMPTY.
                                                                                                    EmailSent = False
                                                                                                End If
                                                                                            Else
                                                                                                ' THE SMTP SERVER ADDRESS WAS EMPTY. NO ATTACHMENT
                                                                                                ' OR CREDENTIAL CHECK RAN.
                                                                                                EmailSent = False
                                                                                            End If
                                                                                        Else
                                                                                            ' THE SMTP SERVER ADDRESS WAS NULL.
                                                                                            EmailSent = False
                                                                                        End If
                                                                                    Else
                                                                                        ' THE IMPORTANCE, ONCE TRIMMED AND LOWER CASED, WAS
                                                                                        ' NOT LOW, NORMAL OR HIGH. FOR EXAMPLE "URGENT" OR
                                                                                        ' "1" ENDS HERE.
                                                                                        EmailSent = False
                                                                                    End If
                                                                                Else
                                                                                    ' THE IMPORTANCE WAS EMPTY.
                                                                                    EmailSent = False
                                                                                End If
                                                                            Else
                                                                                ' THE IMPORTANCE WAS NULL.
                                                                                EmailSent = False
                                                                            End If
                                                                        Else
                                                                            ' THE MESSAGE BODY WAS EMPTY.
                                                                            EmailSent = False
                                                                        End If
                                                                    Else
                                                                        ' THE MESSAGE BODY WAS NULL.
                                                                        EmailSent = False
                                                                    End If
                                                                Else
                                                                    ' THE SUBJECT WAS NULL. AN EMPTY SUBJECT WOULD HAVE
                                                                    ' PASSED.
                                                                    EmailSent = False
                                                                End If
                                                            Else
                                                                ' THE REPLY-TO NAME WAS NOT EMPTY AND
                                                                ' ISFORENAMESURNAMEVALID DID NOT ACCEPT IT, EVEN IF
                                                                ' THE REPLY-TO ADDRESS WAS EMPTY.
                                                                EmailSent = False
                                                            End If
                                                        Else
                                                            ' THE REPLY-TO NAME WAS NULL. A CALLER WITH NO
                                                            ' REPLY-TO NAME MUST PASS AN EMPTY STRING.
                                                            EmailSent = False
                                                        End If
                                                    Else
                                                        ' THE REPLY-TO ADDRESS WAS NOT EMPTY AND
                                                        ' ISEMAILADDRESSVALID DID NOT ACCEPT IT.
                                                        EmailSent = False
                                                    End If
                                                Else
                                                    ' THE REPLY-TO ADDRESS WAS NULL. A CALLER WITH NO
                                                    ' REPLY-TO ADDRESS MUST PASS AN EMPTY STRING.
                                                    EmailSent = False
                                                End If
                                            Else
                                                ' THE SENDER NAME WAS NOT EMPTY AND
                                                ' ISFORENAMESURNAMEVALID DID NOT ACCEPT IT.
                                                EmailSent = False
                                            End If
                                        Else
                                            ' THE SENDER NAME WAS NULL.
                                            EmailSent = False
                                        End If
                                    Else
                                        ' THE SENDER ADDRESS WAS NOT ACCEPTED BY
                                        ' ISEMAILADDRESSVALID.
                                        EmailSent = False
                                    End If
                                Else
                                    ' THE SENDER ADDRESS WAS EMPTY.
                                    EmailSent = False
                                End If
                            Else
                                ' THE SENDER ADDRESS WAS NULL.
                                EmailSent = False
                            End If
                        Else
                            ' THE RECIPIENT NAME WAS NOT EMPTY AND ISFORENAMESURNAMEVALID DID NOT
                            ' ACCEPT IT.
                            EmailSent = False
                        End If
                    Else
                        ' THE RECIPIENT NAME WAS NULL.
                        EmailSent = False
                    End If
                Else
                    ' THE RECIPIENT ADDRESS WAS NOT ACCEPTED BY ISEMAILADDRESSVALID.
                    EmailSent = False
                End If
            Else
                ' THE RECIPIENT ADDRESS WAS EMPTY.
                EmailSent = False
            End If
        Else
            ' EACH ELSE IN THIS CHAIN MATCHES ONE FAILED CHECK. ALL OF THEM RETURN FALSE WITHOUT A
            ' MESSAGE, SO THE CALLER CANNOT TELL WHICH INPUT WAS REJECTED.
            EmailSent = False
        End If

        'RETURN FUNCTION
        Return EmailSent

    End Function

End Module
