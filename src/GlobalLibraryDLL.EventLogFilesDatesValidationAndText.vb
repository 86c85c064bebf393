Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.ServiceProcess
Imports System.Text
Imports System.Web.Mail


Partial Public Class GlobalLibraryDLL


    '*****************************************************************************************************************************************************
    'Public Shared Function InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C(ByVal ReceivedEventMessage As String, _
    'ByVal ReceivedEntryType As String, ByVal ReceivedEventSource As String) As Boolean
    'Possible Values For ReceivedEntryType: Error, FailureAudit, Information, SuccessAudit, Warning

    'Comments: The first three parameters are self explanatory. 
    'The event source is the the name that the event will have once it has been placed in the event log.
    '*****************************************************************************************************************************************************
    Public Shared Function InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C(ByVal ReceivedEventMessage As String, _
    ByVal ReceivedEntryType As String, ByVal ReceivedEventSource As String) As Boolean

        'Start by assuming that the procudure will be unsuccessful
        Dim ReturnBoolean As Boolean = False

        'Validate the values passed to this procedure.
        If ReceivedEventMessage <> Nothing Then
            ' Comparing a String with Nothing in VB treats Nothing as "". So this test and the one
            ' above both reject an empty message as well as Nothing, and the same holds for the
            ' entry type and the source below. True is returned only after WriteEntry has run
            ' without throwing.
            If ReceivedEventMessage <> "" Then
                If ReceivedEntryType <> Nothing Then
                    If ReceivedEntryType <> "" Then
                        ' The entry type is compared after ToLower, so "Error", "ERROR" and
                        ' "error" are all accepted. The same five names are matched again below to
                        ' pick the EventLogEntryType.
                        If ReceivedEntryType.ToLower = "error" Or ReceivedEntryType.ToLower = "failureaudit" Or _
                        ReceivedEntryType.ToLower = "information" Or ReceivedEntryType.ToLower = "successaudit" Or _
                        ReceivedEntryType.ToLower = "warning" Then
                            If ReceivedEventSource <> Nothing Then
                                If ReceivedEventSource <> "" Then
                                    'If we've gotten to this point then everything has been successfully validated.

                                    Try
                                        'Create an instance of the EventLog object.
                                        Dim ApplicationEventLog As New EventLog

                                        'Create a new event source if it doesn't already exist.
                                        If EventLog.SourceExists(ReceivedEventSource) = False Then
                                            ' Creating a source registers it under the Application
                                            ' log and usually needs administrative rights. If this
                                            ' call or SourceExists throws, the Catch below returns
                                            ' False. A source that already exists is used as it is
                                            ' and is not moved to another log. The source is
                                            ' checked again below, so False is returned when it
                                            ' still cannot be found.
                                            EventLog.CreateEventSource(ReceivedEventSource, "Application")
                                        End If

                                        'Continue if the EventSource already exists or if it was created successfully
                                        If EventLog.SourceExists(ReceivedEventSource) = True Then
                                            'Assign the EventSource to the EventLog.
                                            ApplicationEventLog.Source = ReceivedEventSource

                                            'Load the ReceivedEventMessage in according to what kind of EventLogEntryType (ReceivedEntryType) it has been classified as
                                            If ReceivedEntryType.ToLower = "error" Then
                                                'Load the ReceivedEventMessage into the application log as an EventLogEntryType.Error
                                                ApplicationEventLog.WriteEntry(ReceivedEventMessage, EventLogEntryType.Error)

                                                'Update the ReturnBoolean as an indication that the procedure has been successful
                                                ReturnBoolean = True
                                            ElseIf ReceivedEntryType.ToLower = "failureaudit" Then
                                                'Load the ReceivedEventMessage into the application log as an EventLogEntryType.FailureAudit
                                                ApplicationEventLog.WriteEntry(ReceivedEventMessage, EventLogEntryType.FailureAudit)

                                                'Update the ReturnBoolean as an indication that the procedure has been successful
                                                ReturnBoolean = True
                                            ElseIf ReceivedEntryType.ToLower = "information" Then
                                                'Load the ReceivedEventMessage into the application log as an EventLogEntryType.Information
                                                ApplicationEventLog.WriteEntry(ReceivedEventMessage, EventLogEntryType.Information)

                                                'Update the ReturnBoolean as an indication that the procedure has been successful
                                                ReturnBoolean = True
                                            ElseIf ReceivedEntryType.ToLower = "successaudit" Then
                                                'Load the ReceivedEventMessage into the application log as an EventLogEntryType.SuccessAudit
                                                ApplicationEventLog.WriteEntry(ReceivedEventMessage, EventLogEntryType.SuccessAudit)

                                                'Update the ReturnBoolean as an indication that the procedure has been successful
                                                ReturnBoolean = True
                                            ElseIf ReceivedEntryType.ToLower = "warning" Then
                                                'Load the ReceivedEventMessage into the application log as an EventLogEntryType.Warning
                                                ApplicationEventLog.WriteEntry(ReceivedEventMessage, EventLogEntryType.Warning)

                                                'Update the ReturnBoolean as an indication that the procedure has been successful
                                                ReturnBoolean = True
                                            Else
                                                'The entry type did not match any of the supported entry types
                                                ReturnBoolean = False
                                            End If
                                        Else
                                            'Something went wrong while trying to create an EventSource
                                            ReturnBoolean = False
                                        End If
                                        ApplicationEventLog.Close()
                                    Catch ex As Exception
                                        'Something went wrong while trying to perform some action or actions in a Try statement
                                        ReturnBoolean = False
                                    End Try
                                Else
                                    'This procedure has not yet been configured to successfully handle receiving a value of blank for the event source parameter
                                    ReturnBoolean = False
                                End If
                            Else
                                'This procedure has not yet been configured to successfully handle receiving a value of nothing for the event source parameter
                                ReturnBoolean = False
                            End If
                        Else
                            'This procedure has not yet been configured to successfully handle receiving a value other than "Error", "FailureAudit", "Information", "SuccessAudit" or "Warning" for the event entry type parameter.
                            ReturnBoolean = False
                        End If
                    Else
                        'This procedure has not yet been configured to successfully handle receiving a value of blank for the event entry type parameter
                        ReturnBoolean = False
                    End If
                Else
                    'This procedure has not yet been configured to successfully handle receiving a value of nothing for the event entry type parameter
                    ReturnBoolean = False
                End If
            Else
                'This procedure has not yet been configured to successfully handle receiving a value of blank for the event message parameter.
                ReturnBoolean = False
            End If
        Else
            'This procedure has not yet been configured to successfully handle receiving a value of nothing for the event message parameter.
            ReturnBoolean = False
        End If

        'Pass back a return value
        InsertMessage_A_OfEntryType_B_IntoApplicationEventLogFromEventSource_C = ReturnBoolean
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function GetDateSuffixForDay(ByVal ReceivedDayNumber As Integer) As String
    '*****************************************************************************************************************************************************
    Public Shared Function GetDateSuffixForDay(ByVal ReceivedDayNumber As Integer) As String

        'Set the default return value.
        Dim ReturnString As String = ""

        'Confirm that the user has provided a valid day number
        If ReceivedDayNumber <> Nothing Then
            If IsNumeric(ReceivedDayNumber) = True Then
                ' An Integer compared with Nothing is compared with 0, so zero was already turned
                ' away. This test also turns away negative numbers, which return an empty string.
                ' There is no upper limit: 32 or 100 gets "th".
                If ReceivedDayNumber > 0 Then
                    'The user has provided a valid day number. Determine the suffexing string for day.
                    If ReceivedDayNumber = 1 Or ReceivedDayNumber = 21 Or ReceivedDayNumber = 31 Then
                        ' Example: 1, 21 and 31 become "1st", "21st" and "31st" once the caller
                        ' joins number and suffix. 11 is not listed and falls through to "th", as
                        ' in "11th".
                        ReturnString = "st"
                    ElseIf ReceivedDayNumber = 2 Or ReceivedDayNumber = 22 Then
                        ' 2 and 22 give "nd". 12 is not listed and gets "th".
                        ReturnString = "nd"
                    ElseIf ReceivedDayNumber = 3 Or ReceivedDayNumber = 23 Then
                        ' 3 and 23 give "rd". 13 is not listed and gets "th".
                        ReturnString = "rd"
                    Else
                        'If we've gotten to this point then the day number is valid, but doesn't have a special case.
                        'Set the return string to "th"
                        ReturnString = "th"
                    End If
                Else
                    'An invalid day number was provided.
                    ReturnString = ""
                End If
            Else
                'An invalid day number was provided.
                ReturnString = ""
            End If
        Else
            'An invalid day number was provided.
            ReturnString = ""
        End If

        'Pass back a return value
        GetDateSuffixForDay = ReturnString
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function GetEndFilenameFromCompleteFilePath(ByVal ReceivedFilePath As String) As String
    'Comments: This procedure is the reverse of GetFilePathFromCompleteFilePathAndFilename(). 
    '*****************************************************************************************************************************************************
    Public Shared Function GetEndFilenameFromCompleteFilePath(ByVal ReceivedFilePath As String) As String

        'Assume that the procedure will be unsuccessful by default
        Dim ReturnValue As String = ""

        'Make sure the necessary values have been populated and are not empty
        If ReceivedFilePath <> Nothing Then
            ' Nothing compares equal to "" for a String, so both checks reject a missing or empty
            ' path.
            If ReceivedFilePath <> "" Then

                'Make sure that the received file path is valid.
                If IsFilePathValid(ReceivedFilePath) = True Then
                    'If we've gotten to this point then the user has provided a valid file path.                    
                    Dim FileName As String = ""

                    'First get a string that represents just the file name. The file name is at the very end of the complete path. It can contain numeric value and alphabetic characters, however, neither the file name nor the file path can contain these characters "/:*?<>|" 
                    FileName = ReceivedFilePath.Substring((ReceivedFilePath.LastIndexOf("\") + 1), (ReceivedFilePath.Length - ReceivedFilePath.LastIndexOf("\") - 1))

                    ' The name above is everything after the last backslash: "C:\Mail\out.txt"
                    ' gives "out.txt". With no backslash, LastIndexOf returns -1 and the whole
                    ' string is taken. A path ending in a backslash gives an empty name. Forward
                    ' slashes are not treated as separators.
                    If IsFilenameValid(FileName) = True Then
                        'If we've gotten this far then the file name set is a valid full filename.
                        'Pass back just the file name.
                        ReturnValue = FileName
                    Else
                        'The file name that was parsed from the complete file path is not valid as it contains one of these characters "/:*?<>|" - The complete file path and name is named incorrectly
                        ReturnValue = ""
                    End If
                Else
                    'The user did not provide a valid file path.
                    ReturnValue = ""
                End If
            Else
                'The procedure did not receive a value for the file path
                ReturnValue = ""
            End If
        Else
            'The procedure did not receive a value for the file path
            ReturnValue = ""
        End If

        'Pass back a return value
        GetEndFilenameFromCompleteFilePath = ReturnValue
    End Function


    '**********************************************************************************************************
    'Public Shared Function DeleteFileAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As Boolean
    '**********************************************************************************************************
    Public Shared Function DeleteFileAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As Boolean
        'Purpose: This function performs a very specific job.  It takes a complete file path and attempts to delete the file.

        'Assume that the procedure will be successful
        Dim ReturnBoolean As Boolean = True

        ' ReturnBoolean starts True and is set to False on every failed check. So True means
        ' File.Delete ran without throwing.
        If ReceivedFileFullServerFilePath <> Nothing Then
            If ReceivedFileFullServerFilePath <> "" Then
                If IsFilePathValid(ReceivedFileFullServerFilePath) = True Then
                    'Make sure the file exists
                    If DoesFileExistAtFullServerFilePath(ReceivedFileFullServerFilePath) = True Then
                        ' File.Delete does not throw when the file is missing, so the existence
                        ' check above is what makes a missing file return False. A file that is
                        ' read-only, in use or not permitted throws here and also returns False.
                        Try
                            'Delete the file from the computer
                            File.Delete(ReceivedFileFullServerFilePath)
                        Catch ex As Exception
                            'Something went wrong while trying to delete the file
                            ReturnBoolean = False
                        End Try
                    Else
                        'The file doesn't exist anyway, so we cannot delete it.
                        ReturnBoolean = False
                    End If
                Else
                    ' The path was rejected by IsFilePathValid.
                    ReturnBoolean = False
                End If
            Else
                'The Procedure did not receive a value for the file path
                ReturnBoolean = False
            End If
        Else
            'The Procedure did not receive a value for the file path
            ReturnBoolean = False
        End If

        'Pass back a return value
        DeleteFileAtFullServerFilePath = ReturnBoolean
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function ConvertToPropperCase(ByVal ReceivedString As String) As String
    '*****************************************************************************************************************************************************
    Public Shared Function ConvertToPropperCase(ByVal ReceivedString As String) As String

        Dim ReturnString As String = ""

        'Confirm that we have a value to work with.
        If ReceivedString <> Nothing Then
            ' StrConv with ProperCase upper-cases the first letter of each word and lower-cases
            ' the rest, so "jOHN sMITH" gives "John Smith". Empty input and a failed conversion
            ' both return an empty string.
            If ReceivedString <> "" Then
                'Attempt to convert the string to proper case.
                Try
                    'Return the string after it is converted to proper case.
                    ReturnString = StrConv(ReceivedString, VbStrConv.ProperCase)
                Catch ex As Exception
                    'Something went wrong while trying to convert the string to proper case
                    ReturnString = ""
                End Try
            Else
                ReturnString = ""
            End If
        Else
            ReturnString = ""
        End If

        'Pass back a return value
        ConvertToPropperCase = ReturnString
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function IsIPAddressValid(ByVal ReceivedIPAddress As String) As Boolean
    '*****************************************************************************************************************************************************
    Public Shared Function IsIPAddressValid(ByVal ReceivedIPAddress As String) As Boolean

        '*****************************************************************************************************************************************************
        'Start off by assuming that the string will pass validation
        Dim ReturnBoolean As Boolean = True
        'If any invalid characters are found then immediately make the ReturnBoolean = False

        'Make sure the necessary values have been populated and are not empty
        If ReceivedIPAddress <> Nothing Then
            ' ReturnBoolean starts True and is only ever set to False below; no later step sets it
            ' back. One failed test decides the result, even though the remaining tests still run.
            If ReceivedIPAddress <> "" Then

                '*****************************************************************************************************************************************************
                'Check the string for valid numeric characters and periods only.
                'Create an array of valid characters.
                Dim AllowedCharacters(10) As String
                ' AllowedCharacters(10) has an upper bound of 10, giving eleven slots, 0 to 10:
                ' the ten ASCII digits and the period. Spaces, signs and any other character make
                ' the address invalid.
                AllowedCharacters(0) = "1"
                AllowedCharacters(1) = "2"
                AllowedCharacters(2) = "3"
                AllowedCharacters(3) = "4"
                AllowedCharacters(4) = "5"
                AllowedCharacters(5) = "6"
                AllowedCharacters(6) = "7"
                AllowedCharacters(7) = "8"
                AllowedCharacters(8) = "9"
                AllowedCharacters(9) = "0"
                AllowedCharacters(10) = "."

                'Loop through the input string and "hit" each character
                Dim TotalCorrectCharacterHits As Integer = 0
                ' TotalCorrectCharacterHits is used below only as the index into
                ' AllowedCharacters. CorrectMatchCounter is a flag where -1 means the current
                ' character matched.
                Dim CharacterCounter As Integer = 0
                Dim CorrectMatchCounter As Integer = 0

                'Loop through the input string and check each character to see if it belongs to the set of allowed characters.
                '(i.e. - Even if there are other characters that may not belong, it doesn't matter if one character is outside of the set of allowed characters then the string cannot be accepted as valid.
                For CharacterCounter = 0 To (ReceivedIPAddress.Length - 1)
                    ' The flag is reset for each character so that a match on an earlier character
                    ' cannot hide a bad one.
                    CorrectMatchCounter = 0

                    'Loop through the array of allowed characters and try to match the current character being worked with in the input string
                    For TotalCorrectCharacterHits = 0 To (AllowedCharacters.Length - 1)
                        'Check to see if the character appears to be valid
                        If ReceivedIPAddress.Substring(CharacterCounter, 1) = AllowedCharacters(TotalCorrectCharacterHits) Then
                            'The character that was found was actually valid. Update the CorrectMatchCounter to reflect this.
                            CorrectMatchCounter = -1
                        End If
                    Next

                    ' The loop does not stop at the first bad character; ReturnBoolean simply
                    ' stays False.
                    If CorrectMatchCounter = 0 Then
                        'No match was found for the current character in the list of allowed characters.
                        ReturnBoolean = False
                    End If
                Next


                If ReceivedIPAddress.Length >= 7 And ReceivedIPAddress.Length <= 15 Then
                    'The IP Address appears to be roughly in the correct length range.
                    'Start doing more tests.
                    'An IP address cannot start or end with a period.
                    If ReceivedIPAddress.Substring(0, 1) <> "." And ReceivedIPAddress.Substring((ReceivedIPAddress.Length - 1), 1) <> "." Then
                        'An IP address can contain only three periods.
                        Dim TotalPeriodCounter As Integer = 0
                        ' The periods are counted before splitting, so "1.2.3.4.5", which is 9
                        ' characters long, is caught here.
                        For CharacterCounter = 0 To (ReceivedIPAddress.Length - 1)
                            If ReceivedIPAddress.Substring(CharacterCounter, 1) = "." Then
                                TotalPeriodCounter = (TotalPeriodCounter + 1)
                            End If
                        Next

                        ' Exactly three periods means exactly four parts once the string is split.
                        If TotalPeriodCounter = 3 Then
                            '*****************************************************************************************************************************************************
                            'Make sure the string is not entered by accident
                            'Catches two periods next to each other ( .. ) and leading zeros.
                            If ReceivedIPAddress.IndexOf("..") = -1 Then
                                If ReceivedIPAddress.IndexOf(".01") = -1 Then
                                    If ReceivedIPAddress.IndexOf(".02") = -1 Then
                                        If ReceivedIPAddress.IndexOf(".03") = -1 Then
                                            If ReceivedIPAddress.IndexOf(".04") = -1 Then
                                                If ReceivedIPAddress.IndexOf(".05") = -1 Then
                                                    If ReceivedIPAddress.IndexOf(".06") = -1 Then
                                                        If ReceivedIPAddress.IndexOf(".07") = -1 Then
                                                            If ReceivedIPAddress.IndexOf(".08") = -1 Then
                                                                If ReceivedIPAddress.IndexOf(".09") = -1 Then

                                                                    If ReceivedIPAddress.IndexOf(".00") = -1 Then
                                                                        ' Any exception from Split or from the checks inside
                                                                        ' ends with ReturnBoolean set to False in the Catch
                                                                        ' below.
                                                                        Try

                                                                            '**************************************************************************************
                                                                            'Separate the string into each of its four sections and test each one
                                                                            '**************************************************************************************
                                                                            '**************************************************************************************
                                                                            'Use the string object's Split(Char) method to separate the four sections of the IP Address.
                                                                            'This method returns a String array.
                                                                            '^^^ REMEMBER - THE STRING ARRAY CREATED BY THE STRING OBJECT'S SPLIT METHOD WILL STILL CONTAIN ELEMENTS EVEN IF CHARACTERS ARE NOT FOUND TO SPLIT OFF OF. THE ELEMENT WILL HOWEVER CONTAIN AN EMPTY STRING. ^^^

                                                                            Dim AllParts() As String = ReceivedIPAddress.Split(".".ToCharArray)
                                                                            'Determine if there are four positions in this array
                                                                            If AllParts.Length = 4 Then
                                                                                'This code will split off the four parts of the IP Address and returns a four element long array ... good.
                                                                                Dim PartCounter As Integer = 0
                                                                                ' A part has at most 9 digits within 15 characters
                                                                                ' and three periods, and 999999999 is below
                                                                                ' Integer.MaxValue. So Integer.Parse cannot overflow
                                                                                ' on digit-only input here. "1.1.1.999999999" is
                                                                                ' read as 999999999 and turned away by the 0 to 255
                                                                                ' test.
                                                                                Dim IPAddressPartAsInteger As Integer = 0

                                                                                ' Characters that failed the character check still
                                                                                ' reach this loop, because that loop only marks the
                                                                                ' result. Integer.Parse throws on them, and the
                                                                                ' inner Catch sets the result to False.
                                                                                For PartCounter = 0 To (AllParts.Length - 1)
                                                                                    ' With no leading, trailing or doubled period left,
                                                                                    ' every part has at least one character at this
                                                                                    ' point.
                                                                                    If AllParts(PartCounter) <> Nothing Then
                                                                                        If AllParts(PartCounter) <> "" Then
                                                                                            'Check each part to see if it is sandwiched between 0 - 255 (inclusive)
                                                                                            Try
                                                                                                'Convert each part into an Integer value
                                                                                                IPAddressPartAsInteger = Integer.Parse(AllParts(PartCounter))

                                                                                                'Make sure the part was between 0 - 255
                                                                                                If IPAddressPartAsInteger >= 0 And IPAddressPartAsInteger <= 255 Then
                                                                                                Else
                                                                                                    'The part does not contain a value of 0 - 255 (inclusive) and is therefore invalid.
                                                                                                    ReturnBoolean = False
                                                                                                End If
                                                                                            Catch ex As Exception
                                                                                                'Something went wrong converting this value to an integer.
                                                                                                ReturnBoolean = False
                                                                                            End Try
                                                                                        Else
                                                                                            'Something went wrong while trying to create a four element long array
                                                                                            ReturnBoolean = False
                                                                                        End If
                                                                                    Else
                                                                                        'Something went wrong while trying to create a four element long array
                                                                                        ReturnBoolean = False
                                                                                    End If
                                                                                Next
                                                                            Else
                                                                                'Something went wrong while trying to create a four element long array
                                                                                ReturnBoolean = False
                                                                            End If

                                                                            '**************************************************************************************


                                                                        Catch ex As Exception
                                                                            'Something went wrong while trying to cope with an error
                                                                            ReturnBoolean = False
                                                                        End Try
                                                                    Else
                                                                        ' A part starting with "00" was found.
                                                                        ReturnBoolean = False
                                                                    End If
                                                                Else
                                                                    ' From here outward, each Else answers one
                                                                    ' leading-zero pattern, from ".09" back to ".02".
                                                                    ReturnBoolean = False
                                                                End If
                                                            Else
                                                                ReturnBoolean = False
                                                            End If
                                                        Else
                                                            ReturnBoolean = False
                                                        End If
                                                    Else
                                                        ReturnBoolean = False
                                                    End If
                                                Else
                                                    ReturnBoolean = False
                                                End If
                                            Else
                                                ReturnBoolean = False
                                            End If
                                        Else
                                            ReturnBoolean = False
                                        End If
                                    Else
                                        ReturnBoolean = False
                                    End If
                                Else
                                    ' A part starting with "01" was found.
                                    ReturnBoolean = False
                                End If
                            Else
                                ' Two periods in a row were found.
                                ReturnBoolean = False
                            End If
                        Else
                            ' The address does not have exactly three periods.
                            ReturnBoolean = False
                        End If
                    Else
                        ' The address starts or ends with a period.
                        ReturnBoolean = False
                    End If
                Else
                    'The IP address seem not to be in the correct length range of 7 - 15 characters in length
                    ReturnBoolean = False
                End If

                '*****************************************************************************************************************************************************

            Else
                ReturnBoolean = False
            End If
        Else
            ' Nothing and the empty string both land here and are invalid.
            ReturnBoolean = False
        End If

        'Pass back a return value
        IsIPAddressValid = ReturnBoolean
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function DeleteDirectoryAtFullServerFilePath(ByVal ReceivedDirectoryFullServerFilePath As String) As Boolean
    '*****************************************************************************************************************************************************
    Public Shared Function DeleteDirectoryAtFullServerFilePath(ByVal ReceivedDirectoryFullServerFilePath As String) As Boolean
        'Purpose: This function performs a very specific job.  It takes a complete file path and attempts to delete the Directory.

        'Assume that the procedure will be successful
        Dim ReturnBoolean As Boolean = True

        ' As with the file delete, ReturnBoolean starts True and every failed check sets it to
        ' False.
        If ReceivedDirectoryFullServerFilePath <> Nothing Then
            If ReceivedDirectoryFullServerFilePath <> "" Then
                If IsFilePathValid(ReceivedDirectoryFullServerFilePath) = True Then
                    ' A trailing backslash is removed before the existence check and the delete.
                    ' So "C:\Mail\Out\" and "C:\Mail\Out" are handled the same way.
                    If ReceivedDirectoryFullServerFilePath.Substring((ReceivedDirectoryFullServerFilePath.Length - 1), 1) = "\" Then
                        'Remove '\' from the end of the string
                        ReceivedDirectoryFullServerFilePath = ReceivedDirectoryFullServerFilePath.Substring(0, (ReceivedDirectoryFullServerFilePath.Length - 1))
                    End If


                    'Make sure the directory exists
                    If DoesDirectoryExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath) = True Then
                        ' Passing True removes all files and subfolders as well. A read-only file,
                        ' a file in use or a missing permission throws, which is caught here as
                        ' False. Anything removed before the failure stays removed.
                        Try
                            'Delete the Directory from the computer
                            Directory.Delete(ReceivedDirectoryFullServerFilePath, True)
                        Catch ex As Exception
                            'Something went wrong while trying to delete the directory
                            ReturnBoolean = False
                        End Try
                    Else
                        'The directory doesn't exist anyway, so we cannot delete it.
                        ReturnBoolean = False
                    End If
                Else
                    ' The path was rejected by IsFilePathValid.
                    ReturnBoolean = False
                End If
            Else
                'The Procedure did not receive a value for the file path
                ReturnBoolean = False
            End If
        Else
            'The Procedure did not receive a value for the file path
            ReturnBoolean = False
        End If

        'Pass back a return value
        DeleteDirectoryAtFullServerFilePath = ReturnBoolean
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function GetFileCreatedDateTimeForFileAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As DateTime
    '*****************************************************************************************************************************************************
    Public Shared Function GetFileCreatedDateTimeForFileAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As DateTime
        ' New DateTime is DateTime.MinValue, which is returned for every failure. Callers compare
        ' the result with New DateTime to know whether a date was read.
        Dim ReturnDateTime As New DateTime

        'Make sure the necessary values have been populated and are not empty
        If ReceivedFileFullServerFilePath <> Nothing Then
            If ReceivedFileFullServerFilePath <> "" Then
                If IsFilePathValid(ReceivedFileFullServerFilePath) = True Then
                    'Make sure the file exists
                    If DoesFileExistAtFullServerFilePath(ReceivedFileFullServerFilePath) = True Then
                        'Create a fileinfo object to be able to use its exists property.
                        Dim MyFileInfo As New FileInfo(ReceivedFileFullServerFilePath)
                        Try
                            ' The file is checked again because it can be removed between the
                            ' check above and this read.
                            If MyFileInfo.Exists = True Then
                                ' CreationTime is in local time. A copied file gets a new creation
                                ' time but keeps its last write time, so the creation time can be
                                ' the later of the two.
                                ReturnDateTime = MyFileInfo.CreationTime

                                If IsDate(ReturnDateTime) = False Then
                                    ReturnDateTime = New DateTime
                                End If
                            Else
                                ReturnDateTime = New DateTime
                            End If
                        Catch ex As Exception
                            'Something went wrong while trying to get the created time of the file
                            'Return an empty datetime object.
                            ReturnDateTime = New DateTime
                        End Try
                    Else
                        'The file doesn't exist anyway, so cannot find its created datetime
                        ReturnDateTime = New DateTime
                    End If
                Else
                    ' The path was rejected by IsFilePathValid.
                    ReturnDateTime = New DateTime
                End If
            Else
                'The Procedure did not receive a value for the file path
                ReturnDateTime = New DateTime
            End If
        Else
            'The Procedure did not receive a value for the file path
            ReturnDateTime = New DateTime
        End If

        'Pass back a return value
        GetFileCreatedDateTimeForFileAtFullServerFilePath = ReturnDateTime
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function GetFileModifiedDateTimeForFileAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As DateTime
    '*****************************************************************************************************************************************************
    Public Shared Function GetFileModifiedDateTimeForFileAtFullServerFilePath(ByVal ReceivedFileFullServerFilePath As String) As DateTime
        ' As in the created-date function, DateTime.MinValue is the failure value.
        Dim ReturnDateTime As New DateTime

        'Make sure the necessary values have been populated and are not empty
        If ReceivedFileFullServerFilePath <> Nothing Then
            If ReceivedFileFullServerFilePath <> "" Then
                If IsFilePathValid(ReceivedFileFullServerFilePath) = True Then
                    'Make sure the file exists
                    If DoesFileExistAtFullServerFilePath(ReceivedFileFullServerFilePath) = True Then
                        'Create a fileinfo object to be able to use its exists property.
                        Dim MyFileInfo As New FileInfo(ReceivedFileFullServerFilePath)
                        Try
                            ' The file is checked again because it can be removed between the
                            ' check above and this read.
                            If MyFileInfo.Exists = True Then
                                ' LastWriteTime is in local time, like the created date, so the
                                ' two can be compared directly.
                                ReturnDateTime = MyFileInfo.LastWriteTime

                                If IsDate(ReturnDateTime) = False Then
                                    ReturnDateTime = New DateTime
                                End If
                            Else
                                ReturnDateTime = New DateTime
                            End If
                        Catch ex As Exception
                            'Something went wrong while trying to get the modified time of the file
                            'Return an empty datetime object.
                            ReturnDateTime = New DateTime
                        End Try
                    Else
                        'The file doesn't exist anyway, so cannot find its modified datetime
                        ReturnDateTime = New DateTime
                    End If
                Else
                    ' The path was rejected by IsFilePathValid.
                    ReturnDateTime = New DateTime
                End If
            Else
                'The Procedure did not receive a value for the file path
                ReturnDateTime = New DateTime
            End If
        Else
            'The Procedure did not receive a value for the file path
            ReturnDateTime = New DateTime
        End If

        'Pass back a return value
        GetFileModifiedDateTimeForFileAtFullServerFilePath = ReturnDateTime
    End Function


    ''' <summary>
    ''' Returns the later of the two dates. A DateTime compared with Nothing is compared with
    ''' DateTime.MinValue. So if either date is MinValue, the result is MinValue even when the other
    ''' date is real. The file date functions above return MinValue on failure. The comparison uses
    ''' ticks only and ignores DateTimeKind, so both dates are expected in the same time zone.
    ''' </summary>
    Public Shared Function GetTheMostRecentDateTimeOfDateTime_A_AndDateTime_B(ByVal ReceivedDate1 As DateTime, ByVal ReceivedDate2 As DateTime) As DateTime
        '*****************************************************************************************************************************************************
        Dim ReturnDateTime As New DateTime

        'CONFIRM THAT AN ACTUAL DATE OBJECT WAS PASSED.
        'Make sure the necessary values have been populated and are not empty
        If ReceivedDate1 <> Nothing Then
            If IsDate(ReceivedDate1) = True Then
                ' Either date being MinValue makes the result MinValue, as described above.
                If ReceivedDate2 <> Nothing Then
                    If IsDate(ReceivedDate2) = True Then
                        'COMPARE THE TWO DATES TO SEE IF THEY ARE EQUAL
                        If ReceivedDate1 = ReceivedDate2 Then
                            'BOTH DATES ARE EQUAL. RETRUN BOTH DATES. IT MAKES NO DIFFERENCE WHICH ONE IS RETURNED.
                            ReturnDateTime = ReceivedDate1
                        Else
                            'COMPARE THE TWO DATES TO SEE IF ONE IS MORE RECENT THAN THE OTHER.
                            If ReceivedDate1 > ReceivedDate2 Then
                                'DATE_1 WAS MORE RECENT THAN DATE_2. RETRUN DATE_1.
                                ReturnDateTime = ReceivedDate1
                            Else
                                'DATE_2 WAS MORE RECENT THAN DATE_1. RETRUN DATE_2.
                                ReturnDateTime = ReceivedDate2
                            End If
                        End If
                    Else
                        'COULD NOT CONFIRM A REAL DATE. RETURN AN EMPTY DATE.
                        ReturnDateTime = New DateTime
                    End If
                Else
                    'COULD NOT CONFIRM A REAL DATE. RETURN AN EMPTY DATE.
                    ReturnDateTime = New DateTime
                End If
            Else
                'COULD NOT CONFIRM A REAL DATE. RETURN AN EMPTY DATE.
                ReturnDateTime = New DateTime
            End If
        Else
            'COULD NOT CONFIRM A REAL DATE. RETURN AN EMPTY DATE.
            ReturnDateTime = New DateTime
        End If

        'Pass back a return value
        GetTheMostRecentDateTimeOfDateTime_A_AndDateTime_B = ReturnDateTime
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function IsForenameSurnameValid(ByVal ReceivedForenameSurname As String) As Boolean
    'Possible Values For ReceivedForenameSurname: Alphabetic Characters. This Procedure Also Accepts "'" - And " " (Space Characters) But Not At The Start Or End Of The String. The Empty String Is Invalid.
    'Returns: Boolean
    '*****************************************************************************************************************************************************
    Public Shared Function IsForenameSurnameValid(ByVal ReceivedForenameSurname As String) As Boolean

        '*****************************************************************************************************************************************************
        'Default the string as valid
        Dim ReturnBoolean As Boolean = True

        '*****************************************************************************************************************************************************
        'Make sure the string is not empty
        '*****************************************************************************************************************************************************
        If ReceivedForenameSurname <> Nothing Then
            ' The string is lower-cased first, so the allowed list needs only lower-case letters;
            ' "O'Brien" is checked as "o'brien".
            If ReceivedForenameSurname <> "" Then

                'Reset the ReceivedString as not containing any capital alphabetic characters
                ReceivedForenameSurname = ReceivedForenameSurname.ToLower

                '*****************************************************************************************************************************************************
                'Check the string for valid alphabetic characters only.
                'Create an array of valid characters.
                Dim AllowedCharacters(28) As String
                ' AllowedCharacters(28) has an upper bound of 28, giving 29 slots: the 26 letters
                ' a to z, space, hyphen and apostrophe. Letters with accents, such as "é", and
                ' digits make the name invalid.
                AllowedCharacters(0) = "a"
                AllowedCharacters(1) = "b"
                AllowedCharacters(2) = "c"
                AllowedCharacters(3) = "d"
                AllowedCharacters(4) = "e"
                AllowedCharacters(5) = "f"
                AllowedCharacters(6) = "g"
                AllowedCharacters(7) = "h"
                AllowedCharacters(8) = "i"
                AllowedCharacters(9) = "j"
                AllowedCharacters(10) = "k"
                AllowedCharacters(11) = "l"
                AllowedCharacters(12) = "m"
                AllowedCharacters(13) = "n"
                AllowedCharacters(14) = "o"
                AllowedCharacters(15) = "p"
                AllowedCharacters(16) = "q"
                AllowedCharacters(17) = "r"
                AllowedCharacters(18) = "s"
                AllowedCharacters(19) = "t"
                AllowedCharacters(20) = "u"
                AllowedCharacters(21) = "v"
                AllowedCharacters(22) = "w"
                AllowedCharacters(23) = "x"
                AllowedCharacters(24) = "y"
                AllowedCharacters(25) = "z"
                AllowedCharacters(26) = " "
                AllowedCharacters(27) = "-"
                AllowedCharacters(28) = "'"

                'Loop through the input string and "hit" each character
                Dim TotalCorrectCharacterHits As Integer = 0
                Dim CharacterCounter As Integer = 0
                ' CorrectMatchCounter is a flag where -1 means the current character matched.
                Dim CorrectMatchCounter As Integer = 0

                'Loop through the input string and check each character to see if it belongs to the set of allowed characters.
                '(i.e. - Even if there are other characters that may not belong, it doesn't matter if one character is outside of the set of allowed characters then the string cannot be accepted as valid.
                For CharacterCounter = 0 To (ReceivedForenameSurname.Length - 1)
                    ' The flag is reset for each character so that an earlier match cannot hide a
                    ' bad one.
                    CorrectMatchCounter = 0

                    'Loop through the array of allowed characters and try to match the current character being worked with in the input string
                    For TotalCorrectCharacterHits = 0 To (AllowedCharacters.Length - 1)
                        'Check to see if the character appears to be valid
                        If ReceivedForenameSurname.Substring(CharacterCounter, 1) = AllowedCharacters(TotalCorrectCharacterHits) Then
                            'The character that was found was actually valid. Update the CorrectMatchCounter to reflect this.
                            CorrectMatchCounter = -1
                        End If
                    Next

                    ' The loop keeps going after a bad character; the result just stays False.
                    If CorrectMatchCounter = 0 Then
                        'No match was found for the current character in the list of allowed characters.
                        ReturnBoolean = False
                    End If
                Next

                '*****************************************************************************************************************************************************
                'Make sure the string does not start or end with a space
                If ReceivedForenameSurname.Substring(0, 1) <> " " And ReceivedForenameSurname.Substring((ReceivedForenameSurname.Length - 1), 1) <> " " Then
                    '*****************************************************************************************************************************************************
                Else
                    ' Only a space is tested at the two ends. A name that starts or ends with a
                    ' hyphen or an apostrophe, such as "-ann", still passes. Spaces inside the
                    ' name, even several in a row, are allowed.
                    ReturnBoolean = False
                End If
            Else
                'The string is empty
                ReturnBoolean = False
            End If
        Else
            'The string is empty
            ReturnBoolean = False
        End If

        'Set the boolean value for the return string back to the calling routine.
        IsForenameSurnameValid = ReturnBoolean
    End Function


    '*****************************************************************************************************************************************************
    'Public Overloads Shared Function GetCompleteTextFileInStringFormatAtFullServerFilePath(ByVal ReceivedTextFileFullServerFilePath As String) As String
    '*****************************************************************************************************************************************************
    Public Overloads Shared Function GetCompleteTextFileInStringFormatAtFullServerFilePath(ByVal ReceivedTextFileFullServerFilePath As String) As String

        'Default the function's return value
        Dim ReturnValue As String = ""

        'Validate the parameter.
        If ReceivedTextFileFullServerFilePath <> Nothing Then
            If ReceivedTextFileFullServerFilePath <> "" Then
                ' The path must pass IsFilePathValid before the file is looked for.
                If GlobalLibraryDLL.IsFilePathValid(ReceivedTextFileFullServerFilePath) = True Then
                    'Make sure the file that we're looking for exists.
                    If GlobalLibraryDLL.DoesFileExistAtFullServerFilePath(ReceivedTextFileFullServerFilePath) = True Then
                        'Create a fileinfo object to be able to use its exists property.
                        Dim TextFileInfoObject As New FileInfo(ReceivedTextFileFullServerFilePath)
                        ' The reader starts as Nothing so the Catch and the block after the Try
                        ' can tell whether it was opened before closing it.
                        Dim TextFileStreamReader As StreamReader = Nothing

                        'Make sure that the text file exists
                        If TextFileInfoObject.Exists = True Then
                            'TEXT FILE EXISTS. ATTEMPT TO READ IT.
                            Try
                                '**************************************************************************************************
                                'Get the contents of the text file

                                'Create a stream reader to read the text file.
                                'Note the stream reading starts from the first available line (Point 0) and extends to the very last line of the text file.
                                TextFileStreamReader = TextFileInfoObject.OpenText

                                'Read the complete incoming text file into the return value.
                                ReturnValue = TextFileStreamReader.ReadToEnd
                                ' OpenText reads the file as UTF-8. ReadToEnd keeps the line
                                ' endings as they are in the file, so CR LF pairs remain for
                                ' GetKey_A_FromSection_B_FromINIFileString_C. Closing a
                                ' StreamReader that is already closed does not throw, so the later
                                ' Close calls are harmless.
                                TextFileStreamReader.Close()

                                'INI FILE IS LOADED, CLOSE AND RELEASE IT.
                                '**************************************************************************************************
                            Catch ex As Exception
                                'Something went wrong while trying to load the text file. Close and release it.
                                If TextFileStreamReader IsNot Nothing Then
                                    ' The reader may have been opened before the failure, so it is
                                    ' closed here.
                                    TextFileStreamReader.Close()
                                End If
                                ' An empty file also returns an empty string, so callers cannot
                                ' tell an empty file from a failed read.
                                ReturnValue = ""
                            End Try

                            'CLOSE AND RELEASE THE STREAMREADER EVEN IF THERE WAS AN ERROR WHILE TRYING TO READ THE LINES FROM THE INI FILE.
                            If TextFileStreamReader IsNot Nothing Then
                                ' This runs after both the success path and the Catch path.
                                TextFileStreamReader.Close()
                            End If
                        Else
                            'INI FILE DOES NOT EXIST.
                            ReturnValue = ""
                        End If
                    Else
                        'INI FILE DOES NOT EXIST.
                        ReturnValue = ""
                    End If
                Else
                    'INVALID INI FILE PATH WAS PASSED TO THIS PROCEDURE.
                    ReturnValue = ""
                End If
            Else
                'INVALID INI FILE PATH WAS PASSED TO THIS PROCEDURE.
                ReturnValue = ""
            End If
        Else
            'INVALID INI FILE PATH WAS PASSED TO THIS PROCEDURE.
            ReturnValue = ""
        End If

        'Pass back a return value
        GetCompleteTextFileInStringFormatAtFullServerFilePath = ReturnValue
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function IsCharacterANumericCharacter(ByVal ReceivedCharacter As String) As Boolean
    'Possible Values For ReceivedCharacter: Single Number Or Character From 1 - 0
    'Returns: Boolean
    '*****************************************************************************************************************************************************
    Public Shared Function IsCharacterANumericCharacter(ByVal ReceivedCharacter As String) As Boolean

        'Default the boolean value to false.
        Dim ReturnBoolean As Boolean = False
        '*****************************************************************************************************************************************************

        'Confirm that the received string is not empty.
        If ReceivedCharacter <> Nothing Then
            ' Nothing compares equal to "" for a String, so both checks reject a missing or empty
            ' value.
            If ReceivedCharacter <> "" Then
                'Confirm that the received string has exactly the length of one character.
                If ReceivedCharacter.Length = 1 Then
                    'Make sure that the characters have been convered using the same case (i.e. All uppercase, all lowercase or proper case)
                    'Reset the ReceivedString to all lowercase
                    ReceivedCharacter = ReceivedCharacter.ToLower

                    '*****************************************************************************************************************************************************
                    'Check the character for valid numeric characters only.
                    'Create an array of valid characters.
                    Dim AllowedCharacters(9) As String
                    ' Only the ASCII digits 0 to 9 count. Digits from other scripts, and strings
                    ' such as "12" or " 5", return False.
                    AllowedCharacters(0) = "1"
                    AllowedCharacters(1) = "2"
                    AllowedCharacters(2) = "3"
                    AllowedCharacters(3) = "4"
                    AllowedCharacters(4) = "5"
                    AllowedCharacters(5) = "6"
                    AllowedCharacters(6) = "7"
                    AllowedCharacters(7) = "8"
                    AllowedCharacters(8) = "9"
                    AllowedCharacters(9) = "0"

                    'Loop through the array of allowed characters
                    Dim TotalCorrectCharacterHits As Integer = 0

                    'Loop through the array of allowed characters and try to match the current character being
                    'worked with in the input string
                    For TotalCorrectCharacterHits = 0 To (AllowedCharacters.Length - 1)
                        'Check to see if the character that is being worked with appears to be valid.
                        If ReceivedCharacter = AllowedCharacters(TotalCorrectCharacterHits) Then
                            'The character that was found was actually valid. Set the boolean to true.
                            ReturnBoolean = True
                        End If
                    Next

                    '*****************************************************************************************************************************************************


                Else
                    'String is not the correct length. It must be 1 character in length.
                    ReturnBoolean = False
                End If
            Else
                'An empty string is not a numeric character.
                ReturnBoolean = False
            End If
        Else
            'No character was received.
            ReturnBoolean = False
        End If

        'Pass back a return value
        IsCharacterANumericCharacter = ReturnBoolean
    End Function


    '*****************************************************************************************************************************************************
    'Public Shared Function GetKey_A_FromSection_B_FromINIFileString_C(ByVal ReceivedTargetKey As String, ByVal ReceivedTargetSection As String, ByVal ReceivedINIFileString As String) As String
    '*****************************************************************************************************************************************************
    Public Shared Function GetKey_A_FromSection_B_FromINIFileString_C(ByVal ReceivedTargetKey As String, ByVal ReceivedTargetSection As String, ByVal ReceivedINIFileString As String) As String

        'REVIEW RECEIVED VALUES
        'Default the function's return value
        Dim ReturnValue As String = ""

        'Check to see if the user has specified a valid target key to check for.
        If ReceivedTargetKey <> Nothing Then
            ' VB compares a String with Nothing as if it were "". So each pair of checks here
            ' rejects both Nothing and the empty string, for the key, the section and the text.
            If ReceivedTargetKey <> "" Then
                'Check to see if the user has specified a valid target section that the key should live in.
                If ReceivedTargetSection <> Nothing Then
                    If ReceivedTargetSection <> "" Then
                        'Check to see if the user has specified a valid string INI File.
                        If ReceivedINIFileString <> Nothing Then
                            ' The text must contain at least one CR LF pair. A single line, or
                            ' text whose lines end with LF only, is turned away by the check below
                            ' and returns an empty string.
                            If ReceivedINIFileString <> "" Then
                                'Validate the string file.
                                If ReceivedINIFileString.IndexOf(vbCrLf) <> -1 Then
                                    '****************************************************************************************************************************************************



                                    'NOTE: The carriage return line feed must be broken apart on each line using (ASCII=013 + ASCII=010) CHR(13) + CHR(10) - The Windows operate based computers always store their carriage return differently than Unix and Linux computers.
                                    Dim FileLinesAsArray() As String = ReceivedINIFileString.Split(Chr(13))



                                    'CHECK TO SEE IF THE RECEIVED KEY EXISTS IN THE RECEIVED SECTION
                                    Dim CurrentINIFileLinesCounter As Integer = 0                       'Used for telling what particular line position is being worked with within this string array.
                                    ' These counters and the flag are each set before they are
                                    ' used below, so their declared starting values do not matter.
                                    Dim TotalValidSectionHeaderLinesCounter As Integer                  'Used for telling how many lines are the same as the section header that we are searching for.
                                    Dim SectionHeaderAndKeyContainerFirstFoundFlag As Boolean           'Used to control when a valid key and section has been found on a particular line within the INI File.
                                    Dim TotalValidKeysInSectionFound As Integer                         'Used to get a count of how many key/value pairs have been found within the valid section header. (In the event that a single valid section header would contain multiple lines with the same key name)
                                    'LOOP THROUGH THE CONTENTS OF THE INI FILE

                                    'MAKE SURE THE INI FILE COULD BE BROKEN INTO A STRING ARRAY
                                    If FileLinesAsArray.Length > 0 Then
                                        '**************************************************************************************************
                                        'REMOVE ANY REMAINING CARRIAGE RETURN AND LINE FEED CHARACTERS FROM EACH LINE
                                        For CurrentINIFileLinesCounter = 0 To (FileLinesAsArray.Length - 1)
                                            ' The text was split on CR alone, which leaves each LF
                                            ' at the start of the next line. Removing both here
                                            ' turns "a=1" CR LF "b=2" into the lines "a=1" and
                                            ' "b=2".
                                            FileLinesAsArray(CurrentINIFileLinesCounter) = Replace(FileLinesAsArray(CurrentINIFileLinesCounter), vbCr, "")
                                            ' A lone LF inside a piece is removed as well. So two
                                            ' lines separated by LF without a CR are joined: "a=1"
                                            ' LF "b=2" becomes the single line "a=1b=2".
                                            FileLinesAsArray(CurrentINIFileLinesCounter) = Replace(FileLinesAsArray(CurrentINIFileLinesCounter), vbLf, "")
                                        Next

                                        ' In the next loop a line counts as the header only when
                                        ' it equals "[" + section + "]" exactly, ignoring case. A
                                        ' header with spaces inside or around the brackets, or
                                        ' with a trailing comment, is not counted. The section
                                        ' must be found exactly once, or the function returns an
                                        ' empty string.
                                        TotalValidSectionHeaderLinesCounter = 0

                                        '**************************************************************************************************
                                        'REPLACE ANY LINES THAT ARE NOTHING WITH AN EMPTY STRING
                                        For CurrentINIFileLinesCounter = 0 To (FileLinesAsArray.Length - 1)
                                            If FileLinesAsArray(CurrentINIFileLinesCounter) = Nothing Then
                                                FileLinesAsArray(CurrentINIFileLinesCounter) = ""
                                            End If
                                        Next

                                        '**************************************************************************************************
                                        'MAKE SURE THAT THE TARGET SECTION THAT WAS GIVEN ACTUALLY EXISTS
                                        For CurrentINIFileLinesCounter = 0 To (FileLinesAsArray.Length - 1)

                                            'REMOVE THE UPPER/LOWER CASE ISSUES BY CONVERTING EVERYTHING TO LOWER CASE
                                            If FileLinesAsArray(CurrentINIFileLinesCounter).ToLower = "[" + ReceivedTargetSection.ToLower + "]" Then
                                                'Update the counter to reflect the number of times that the received target section appears in the original INI File string.
                                                TotalValidSectionHeaderLinesCounter += 1
                                            End If
                                        Next

                                        '**************************************************************************************************
                                        'CHECK THAT THE PROPER NUMBER OF SECTIONS WERE FOUND INSIDE THE ORIGINAL INI FILE STRING.
                                        If TotalValidSectionHeaderLinesCounter = 1 Then
                                            'Section was found in the array. Reset the counter to zero to reflect the number of times that the key should appear in the given section.
                                            SectionHeaderAndKeyContainerFirstFoundFlag = False
                                            ' From here a line is searched only while it sits
                                            ' after the target header and before the next line
                                            ' that starts with "["; lines before the header are
                                            ' ignored. Keys are matched ignoring case and must
                                            ' start at the first column with no space before the
                                            ' "=". So "Server = x" does not match the key
                                            ' "Server", while "server=x" does.
                                            TotalValidKeysInSectionFound = 0

                                            '**************************************************************************************************
                                            'LOOP THROUGH IF THE ARRAY WORKED AND FIND ALL KEYS IN THE ORIGINAL INI FILE STRING THAT ARE EQUAL TO THE GIVEN KEY.
                                            For CurrentINIFileLinesCounter = 0 To (FileLinesAsArray.Length - 1)
                                                'CONFIRM THAT THE LINE IN THE ARRAY IS NOT EMPTY.
                                                If FileLinesAsArray(CurrentINIFileLinesCounter) <> Nothing Then
                                                    ' Only lines whose first character is ";" or "#" are
                                                    ' treated as comments; an indented comment line is
                                                    ' read like any other line. The Substring(0, 1)
                                                    ' calls below rely on the line being non-empty,
                                                    ' which this check guarantees.
                                                    If FileLinesAsArray(CurrentINIFileLinesCounter) <> "" Then
                                                        'Confirm that the line contains a line to check for a key
                                                        If (FileLinesAsArray(CurrentINIFileLinesCounter).Substring(0, 1) <> ";") And (FileLinesAsArray(CurrentINIFileLinesCounter).Substring(0, 1) <> "#") Then
                                                            '**************************************************************************************************
                                                            'CHECK TO SEE IF THE SECTION HAS BEEN FOUND FOR BECAUSE THE ACTUAL KEY FOR THIS SECTION OCCURRS AFTER THE SECTION
                                                            If FileLinesAsArray(CurrentINIFileLinesCounter).ToLower = "[" + ReceivedTargetSection.ToLower + "]" Then
                                                                'START THE SEARCH BECAUSE WHAT FOLLOWS BELOW THE CURRENT LINE AFTER THE SECTION HEADER ARE THE KEYS LOOKING FOR
                                                                SectionHeaderAndKeyContainerFirstFoundFlag = True
                                                            ElseIf (FileLinesAsArray(CurrentINIFileLinesCounter).Substring(0, 1) = "[") Then
                                                                'STOP THE SEARCH BECAUSE ANOTHER SECTION HEADER HAS BEEN REACHED
                                                                SectionHeaderAndKeyContainerFirstFoundFlag = False
                                                            End If

                                                            '**************************************************************************************************
                                                            'CHECK TO SEE IF THE ACTUAL KEY THAT WE SHOULD BE LOOKING FOR IS CONTAINED IN THE SECTION
                                                            'If the line starts with the name of the key we are looking for followed by an equal sign then the value follows the equal sign.
                                                            'Start reading data just after the location where the equal sign is found.
                                                            If (SectionHeaderAndKeyContainerFirstFoundFlag = True) AndAlso (FileLinesAsArray(CurrentINIFileLinesCounter).Length >= (ReceivedTargetKey.Length + 1)) Then
                                                                'FIND OUT IF WE'VE FOUND ANY OF THE LINES THAT CONTAIN THE TARGET KEY
                                                                If FileLinesAsArray(CurrentINIFileLinesCounter).Substring(0, (ReceivedTargetKey.Length + 1)).ToLower = ReceivedTargetKey.ToLower + "=" Then
                                                                    'WE'VE FOUND ANOTHER KEY THAT SEEMS TO MATCH THE TARGET KEY IN THE CURRENT TARGET SECTION
                                                                    TotalValidKeysInSectionFound += 1

                                                                    'LOAD THE FIRST OCCURANCE OF A KEY TO A STRING THAT WILL BE PASSED BACK BY THE FUNCTION.
                                                                    If ReturnValue = "" Then
                                                                        ' The value is everything after the key and its
                                                                        ' equal sign up to the end of the line, kept as
                                                                        ' written with its case and spaces. Example: key
                                                                        ' "Port", line "port=25" has length 7, so the start
                                                                        ' is 4 + 1 = 5 and the length is 7 - 1 - 4 = 2,
                                                                        ' giving "25".
                                                                        ReturnValue = FileLinesAsArray(CurrentINIFileLinesCounter).Substring((ReceivedTargetKey.Length + 1), (FileLinesAsArray(CurrentINIFileLinesCounter).Length - 1 - ReceivedTargetKey.Length))
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next 'Go to the next line in the array and start checking each line again

                                            '**************************************************************************************************
                                            'CHECK TO BE SURE THAT ONLY ONE KEY WAS FOUND TO MATCH THE GIVEN KEY IN THE CORRECT SECTION.
                                            If TotalValidKeysInSectionFound <> 1 Then
                                                ' The key must appear exactly once in the section.
                                                ' None gives an empty string, and two or more also
                                                ' give an empty string, even though the first value
                                                ' was captured. A key that is present with nothing
                                                ' after "=" also returns an empty string, so callers
                                                ' cannot tell these cases apart.
                                                ReturnValue = ""
                                            End If

                                        Else
                                            ' The section header was missing or appeared more than
                                            ' once.
                                            ReturnValue = "" 'The incoming section was not found exactly once in the array
                                        End If

                                    Else
                                        ReturnValue = "" 'Could not split the first string into an array using the carriage return delimiter
                                    End If

                                    '****************************************************************************************************************************************************
                                Else
                                    ' No CR LF pair was found in the text.
                                    ReturnValue = "" 'The passed string cannot be validated
                                End If
                            Else
                                ReturnValue = "" 'String passed was empty
                            End If
                        Else
                            ReturnValue = "" 'String was not passed at all
                        End If
                    Else
                        'String passed was empty
                        ReturnValue = ""
                    End If

                Else
                    'String was not passed at all
                    ReturnValue = ""
                End If
            Else
                'String contained no characters
                ReturnValue = ""
            End If
        Else
            'String was not passed at all
            ReturnValue = ""
        End If


        'Return a value to the calling routine
        GetKey_A_FromSection_B_FromINIFileString_C = ReturnValue
    End Function


End Class
