Option Strict Off
Option Explicit On

Imports System.DateTime
Imports System.Globalization
Imports System.IO
Imports System.IO.Stream
Imports System.Web
Imports System.Web.Mail
Imports System.Xml


Partial Public Class GlobalLibraryDLL

    'Contains time and date formatting functions


    '#######################################################################
    '#                        Functions Code                               #
    '#######################################################################

#Region "Validate File Path"

    ''' <summary>
    ''' Checks the text of a drive-letter path and returns True or False; this function does not
    ''' itself look at whether the path exists. The length must be 2 to 256 characters, counting the
    ''' drive, so "c:\" leaves 253 characters for everything after it. Accepted shapes include "c:",
    ''' "c:\", "c:\docs\report.txt", and forms with no backslash after the colon such as "c:docs".
    ''' Every segment after the drive, including a final file name, is tested with
    ''' IsDirectoryNameValid. VB string literals do not escape backslashes, so the "\\" searched for
    ''' below is two characters. Any doubled backslash anywhere fails the path, and that includes
    ''' paths starting with "\\". A leading space always fails because the colon must be the second
    ''' character. ToLower changes only this local copy, since the argument is passed ByVal.
    ''' </summary>
    Public Shared Function IsFilePathValid(ByVal ReceivedFilePath As String) As Boolean

        '******************************************************************************************
        'Purpose:   Validates a file path, either a file path or a directory path.
        '           - minimum length of criteria must be a drive letter and no slash, "c:\"
        '           - maximum length of a file path is 256 characters, which would be a filename
        '             of maximum length at the end of the file path
        '           - first two characters must be in the format: "x:" where x is an alphabetic
        '           character, a-z or A-Z, and x:" do not end in a slash.
        '           - cannot contain "//" characters
        '           - cannot contain "\\" characters after the first two characters at the start
        '           of the file path, if the file path is required for a network share then a drive
        '           letter must be used in the format: "x:\Folder\Docs\etc\filename.txt"
        '           - cannot end in a double slash "\\"
        '           - cannot start with a double slash "\\"
        '           - must be fully compliant to the above requirements or will not pass the test
        '          - if after two characters there is an invalid use of backslash then the file
        '            file path will fail validation, for example it cannot contain "\\" and so will
        '           fail on this criteria.
        '           - checks if each directory section of the file path is valid
        '           - file name is optional
        '******************************************************************************************
        'Notes:     - file path provided to this function by the calling program must include 
        '             the full file path, not just the end filename
        '           - the received file path is reformatted to remove spacing at the start and end
        '             of the file path, but this process is ignored and not used to fail the file
        '             path validation criteria
        '******************************************************************************************
        'Assumes:   - file path is passed to the function sequencially character by character 
        '             starting from the first character in the file path (backwards parsing, from
        '             end of filepath backwards will fail this function)
        '           - all slash characters are backslash \ not forwardslash /
        '******************************************************************************************
        'Parameters:        ReceivedFilePath - file path to be validated, not necessarily complete 
        '                                      file path, could be just a directory path
        'Returns:           True - file path is valid
        '                   False - file path is invalid
        '******************************************************************************************
        'Throws:    None
        '******************************************************************************************

        'Local variables
        Dim myFilePathValid As Boolean = True

        'The criteria used for this function in the following order:
        '       - minimum length of criteria must be a drive letter and no slash, "c:\"
        '       - maximum length of a file path is 256 characters, which would be a filename
        '           of maximum length at the end of the file path
        '       - first two characters must be in the format: "x:" where x is an alphabetic
        '           character, a-z or A-Z, and x:" do not end in a slash.
        '       - cannot contain "//" characters
        '       - cannot contain "\\" characters after the first two characters at the start
        '       of the file path, if the file path is required for a network share then a
        '       drive letter must be used in the format: "x:\Folder\Docs\etc\filename.txt"
        '       - cannot end in a double slash "\\"
        '       - cannot start with a double slash "\\"
        '       - must be fully compliant to the above requirements or will not pass the test
        '       - if after two characters there is an invalid use of backslash then the file
        '           file path will fail validation, for example it cannot contain "\\" and so will
        '           fail on this criteria.
        '       - checks if each directory section of the file path is valid
        '       - file name is optional

        'Check that file path is not empty or nothing
        If ReceivedFilePath <> Nothing Then

            ' VB string comparison treats Nothing as equal to "", so the outer test already sends
            ' both Nothing and an empty string to its False branch. Either way the result for
            ' empty input is False.
            If ReceivedFilePath <> "" Then

                'The shortest file path without the filename is "x:", e.g. "C:".  Therefore check 
                'that the file path string is minimum length of 2
                If (ReceivedFilePath.Length >= 2) Then

                    'The longest file path is 256 characters including the filename
                    'Therefore check that the file path string is maximum length of 256
                    If (ReceivedFilePath.Length <= 256) Then

                        'Allows uppercase or lowercase letters to be used in the file path
                        ReceivedFilePath = ReceivedFilePath.ToLower()

                        'Check file path doesn't contain any forwardslash characters /
                        If (ReceivedFilePath.IndexOf("/") = -1) Then

                            'Check the file path doesn't contain \\
                            If (ReceivedFilePath.IndexOf("\\") = -1) Then

                                'First character must be an Alphabetic character x:
                                If IsCharacterAnAlphaCharacter(ReceivedFilePath.Substring(0, 1)) Then

                                    'Second character must be:
                                    '":"
                                    If ReceivedFilePath.Substring(1, 1) = ":" Then

                                        'The shortest file path without the filename is "x:", e.g. "C:".  
                                        'Therefore if length equals two at this point in the code it 
                                        'means the file path contains a drive letter and the colon only
                                        If ReceivedFilePath.Length = 2 Then

                                            'The two character string passed the test, e.g. "C:", so the
                                            'file path is therefore valid as it is the drive letter
                                            myFilePathValid = True

                                            'The two character string passed the test, but then if the length 
                                            'equals 3 it means the file path contains the drive letter, the
                                            'colon and then one further character must equal a \ or this 
                                            'character might be the start of a new directory name
                                        ElseIf (ReceivedFilePath.Length = 3) Then

                                            'File path should contain a backslash after the x: at the start,
                                            'index 2, e.g. c:\, or the start of a directory name before the 
                                            'next backslash c:Docs
                                            If ReceivedFilePath.Substring(2, 1) = "\" Then

                                                'The backslash character follows the x: correctly 
                                                'therefore the file path passed this test
                                                myFilePathValid = True

                                                'If not a backslash then this character could be the start
                                                'of a directory name, so test it against directory naming
                                                'convensions
                                            ElseIf IsDirectoryNameValid(ReceivedFilePath.Substring(2, 1)) Then

                                                'The directory name character passed the test 
                                                'therefore the file path passed this test
                                                myFilePathValid = True

                                                'Anything else and the file path is invalid
                                            Else

                                                'The file path contains invalid characters or invalid 
                                                'sections therefore the file path is invalid
                                                myFilePathValid = False
                                            End If

                                            'If not 2 or 3 characters in length then it means the file 
                                            'path is a directory and/or a file name
                                        Else

                                            'The shortest directory path without the filename is also "x:", 
                                            'e.g. "C:".  Therefore check that the file path string has a 
                                            'directory section of minimum length of 0 after the initial 
                                            'x: at the start of the file path
                                            'For example, this is the same because the minimum directory path 
                                            'field is still 0 characters after the initial "C:":
                                            'C:
                                            'And so is this:
                                            'c:\Docs
                                            Dim myDirectoryPath As String = ""
                                            ' From here the path is at least four characters long.
                                            ' The drive prefix is dropped, then at most one
                                            ' leading and one trailing backslash are removed. For
                                            ' example "c:\docs\files\" becomes "docs\files".
                                            ' Doubled backslashes were rejected earlier, so what
                                            ' remains is never empty and never starts or ends with
                                            ' a backslash. That keeps the Substring calls below
                                            ' within the string.
                                            myDirectoryPath = ReceivedFilePath.Substring(2, ReceivedFilePath.Length - 2)

                                            'Check whether the first character is a backslash
                                            'If so ditch the backslash and retest this directory path
                                            'against directory naming conventions, all other characters
                                            'in the file path should be directory names to be tested 
                                            'against "IsDirectoryNameValid"
                                            If myDirectoryPath.Substring(0, 1) = "\" Then

                                                'If the first characters is a backslash, and this is expected
                                                'then remove this character for testing the rest of the file
                                                'path, if it is not then this test will fail eventually
                                                myDirectoryPath = myDirectoryPath.Substring(1, myDirectoryPath.Length - 1)

                                            End If

                                            'Check whether the last character is a backslash
                                            'If so ditch the backslash and retest this directory path
                                            'against directory naming conventions, all other characters
                                            'in the file path should be directory names to be tested 
                                            'against "IsDirectoryNameValid"
                                            If myDirectoryPath.Substring(myDirectoryPath.Length - 1, 1) = "\" Then

                                                'If the last character is a backslash, and this is expected
                                                'then remove this character for testing the rest of the file
                                                'path, if it is not then this test will fail eventually
                                                myDirectoryPath = myDirectoryPath.Substring(0, myDirectoryPath.Length - 1)

                                            End If

                                            'Check that the string between the drive and the file name
                                            'doesn't start or end with a backslash, if it does this is invalid
                                            If (myDirectoryPath.Substring(0, 1) <> "\") And _
                                               (myDirectoryPath.Substring(myDirectoryPath.Length - 1, 1) <> "\") Then

                                                'First character of file path is not a backslash and last character
                                                'of file path is not a backslash therefore continue with the rest 
                                                'of the test

                                                Try

                                                    'Now test the directory path with directory naming conventions
                                                    'available in global for "IsDirectoryNameValid"
                                                    Dim mySplitArray() As String = myDirectoryPath.Split("\".ToCharArray())
                                                    ' Splitting the remainder on backslash gives one
                                                    ' entry per directory or file name, so
                                                    ' "docs\files\a.txt" gives three entries. Each entry
                                                    ' is then checked separately against the directory
                                                    ' naming rules.
                                                    Dim myCounter As Integer = 0

                                                    ' The loop does not stop at the first bad entry.
                                                    ' Inside it the flag only ever moves to False, so
                                                    ' one failing segment fails the whole path wherever
                                                    ' it appears.
                                                    For myCounter = 0 To mySplitArray.Length - 1

                                                        'string derived from split array must not be nothing or blank
                                                        If (mySplitArray(myCounter) <> Nothing) Then

                                                            If (mySplitArray(myCounter) <> "") Then

                                                                'Check the directory name against the naming conventions
                                                                If IsDirectoryNameValid(mySplitArray(myCounter)) = True Then

                                                                    'Directory name is valid so continue with next test

                                                                Else

                                                                    'Directory name is not valid therefore fail test
                                                                    myFilePathValid = False

                                                                End If

                                                            Else

                                                                'one of the directory names in the path is empty
                                                                'therefore invalid file path
                                                                myFilePathValid = False

                                                            End If
                                                        Else

                                                            'one of the directory names in the path is nothing
                                                            'therefore invalid file path
                                                            myFilePathValid = False

                                                        End If

                                                    Next

                                                Catch myException As Exception

                                                    ' Any exception while splitting or checking a
                                                    ' segment counts as an invalid path and is not
                                                    ' passed to the caller.
                                                    myFilePathValid = False

                                                End Try

                                                'Started with a backslash or ended with a backslash or both
                                                'therefore invalid
                                            Else
                                                myFilePathValid = False
                                            End If

                                        End If

                                        'Second character is a not a colon therefore invalid file path
                                    Else
                                        myFilePathValid = False
                                    End If

                                    'First character is not an alphabetic character therefore 
                                    'invalid file path
                                Else
                                    myFilePathValid = False
                                End If

                                'File path contains two backslashes in it, therefore invalid file path
                            Else
                                myFilePathValid = False
                            End If


                            'File path contains a forward slash in it, therefore invalid file path
                        Else
                            myFilePathValid = False
                        End If

                        'File path length is too long, therefore invalid file path
                    Else
                        myFilePathValid = False
                    End If

                    'File path is too short to contain the drive letter and the subsequent colon
                Else
                    myFilePathValid = False
                End If

                'File path is empty
            Else
                myFilePathValid = False
            End If

            'File path is nothing
        Else
            myFilePathValid = False
        End If

        ' True is the starting value, so the path is valid only if no branch above set the result
        ' to False.
        Return myFilePathValid

    End Function

#End Region

#Region "Get Formatted Duration For Duration In Seconds"

    '*************************************************************************************
    '*************************************************************************************
    '*************************************************************************************
    Public Shared Function GetFormattedDurationForDurationInSeconds(ByVal ReceivedDuration As Integer) As String
        'Purpose:
        '   Returns a string value to the calling code containing the ReceivedDuration value
        '   in seconds in a human readable form.
        'Assumes:
        '   ReceivedDuration is an integer value > 0.  The integer value assumes seconds value.
        'Parameters:
        '       ReceivedDuration - integer value in seconds to be converted into a string value
        '                           in a human readable form
        'Returns:
        '       A string value in human readable format, for example:
        '       "5 Minutes, 56 Seconds"
        '*************************************************************************************
        Dim myFormattedDuration As String = ""
        Dim myMinutes As Integer
        Dim myHours As Integer
        Dim mySeconds As Integer = 0

        ' Zero returns an empty string, the same as a negative value, so a zero duration and an
        ' invalid one cannot be told apart by the result. "0 Seconds" is never produced.
        If ReceivedDuration = 0 Then
            myFormattedDuration = ""

            Return myFormattedDuration
        Else

            If IsNumeric(ReceivedDuration) = True Then

                ' A negative value gives an empty string, the same as zero.
                If ReceivedDuration > 0 Then

                    myMinutes = 0
                    myHours = 0
                    ' The two loops and the two equal-to-60 carries below leave seconds and
                    ' minutes each in the range 0 to 59, with no upper limit on hours. For
                    ' example, 356 gives 5 minutes and 56 seconds, 3600 gives exactly 1 hour, and
                    ' 90000 gives 25 hours because nothing is carried into days. The loops step
                    ' once per minute and once per hour, so the number of passes grows with the
                    ' input.
                    mySeconds = ReceivedDuration

                    'Transcribe the ReceivedDuration value in seconds to duration in Hour(s), Minutes and
                    'Seconds.  While the seconds value is greater than 60 the code deducts 60 from the 
                    'seconds value and increments the Minutes value by 1.  It then does the same with the
                    'minutes value, deducting 60 from the minutes value and incrementing the Hours value by 1.
                    Do While mySeconds > 60
                        myMinutes = myMinutes + 1
                        mySeconds = mySeconds - 60
                    Loop

                    ' The loop above stops at 60, not 59, so exactly 60 leftover seconds are
                    ' carried into a minute here. Without this step, 120 would come out as "1
                    ' Minute, 60 Seconds" instead of "2 Minutes".
                    If mySeconds = 60 Then
                        'Exactly 60 seconds remain, so they make up one more minute
                        myMinutes = myMinutes + 1
                        mySeconds = 0
                    End If

                    Do While myMinutes > 60
                        myHours = myHours + 1
                        myMinutes = myMinutes - 60
                    Loop

                    ' This is the same carry for minutes. 3600 seconds leaves 60 minutes after the
                    ' loop, which becomes 1 hour and 0 minutes here, so the output is just "1
                    ' Hour" with no minutes or seconds part.
                    If myMinutes = 60 Then
                        'Exactly 60 minutes remain, so they make up one more hour
                        myHours = myHours + 1
                        myMinutes = 0
                    End If

                    'Format the String
                    If myHours > 0 Then

                        ' Hours are not capped or split into days, so 90000 seconds gives "25
                        ' Hours".
                        If myHours > 1 Then
                            myFormattedDuration = myFormattedDuration & myHours.ToString & " Hours"
                        Else
                            myFormattedDuration = myFormattedDuration & myHours.ToString & " Hour"
                        End If

                    End If

                    'The hours string part is added for the above numeric variable by the above code
                    'And depending upon the numeric value, if singular, 1, the "Hour" value is formatted
                    'If plural, >1 then "Hours" is formatted within the string

                    If myHours > 0 Then
                        ' When an hour part was written, minutes follow after a comma, and exactly
                        ' 1 uses the singular "Minute".
                        If myMinutes > 0 Then

                            If myMinutes > 1 Then
                                myFormattedDuration = myFormattedDuration & ", " & myMinutes.ToString & " Minutes"
                            Else
                                myFormattedDuration = myFormattedDuration & ", " & myMinutes.ToString & " Minute"
                            End If

                        End If

                    ElseIf myMinutes > 0 Then
                        'This code caters for up to 60 minutes only
                        If myMinutes > 1 Then
                            ' There is no hour part here, so the minutes open the string with no
                            ' leading comma. Minutes are 1 to 59 at this point.
                            myFormattedDuration = myFormattedDuration & myMinutes.ToString & " Minutes"
                        Else
                            myFormattedDuration = myFormattedDuration & myMinutes.ToString & " Minute"
                        End If

                    End If


                    ' A comma goes before the seconds only when an hour or a minute part has
                    ' already been written, so the result never starts with ", ". Parts equal to
                    ' zero are left out. For example, 3605 gives "1 Hour, 5 Seconds" and 61 gives
                    ' "1 Minute, 1 Second".
                    If (myHours > 0) Or (myMinutes > 0) Then
                        'The seconds string part is added for the above numeric variable by the following code
                        'And depending upon the numeric value, if singular, 1, the "Second" value is formatted
                        'If plural, >1 then "Seconds" is formatted within the string
                        If mySeconds > 0 Then

                            If mySeconds > 1 Then
                                myFormattedDuration = myFormattedDuration & ", " & mySeconds.ToString & " Seconds"
                            Else
                                myFormattedDuration = myFormattedDuration & ", " & mySeconds.ToString & " Second"
                            End If

                        End If

                    Else
                        ' With no hours and no minutes the seconds stand alone. For example, 45
                        ' gives "45 Seconds" and 1 gives "1 Second".
                        If mySeconds > 0 Then

                            If mySeconds > 1 Then
                                myFormattedDuration = myFormattedDuration & mySeconds.ToString & " Seconds"
                            Else
                                myFormattedDuration = myFormattedDuration & mySeconds.ToString & " Second"
                            End If

                        End If

                    End If

                    ' The result uses English words with plurals, where exactly 1 takes the
                    ' singular, so 3661 gives "1 Hour, 1 Minute, 1 Second".
                    Return myFormattedDuration

                Else

                    'ReceivedDuration is a negative value
                    'Therefore parameter is invalid
                    myFormattedDuration = ""

                    Return myFormattedDuration

                End If

            Else

                'ReceivedDuration is not a numeric value
                'Therefore parameter is invalid
                myFormattedDuration = ""

                Return myFormattedDuration

            End If

        End If

    End Function

    '*************************************************************************************
    '*************************************************************************************
    '*************************************************************************************
    '*************************************************************************************
    '*************************************************************************************

#End Region

#Region "Get CMI File Duration For Duration In Seconds"

    ''' <summary>
    ''' Produces a time code made of at least four hour digits, a colon, two minute digits, a colon,
    ''' two second digits and ".00". For example, 356 seconds gives "0000:05:56.00" and 3661 gives
    ''' "0001:01:01.00". Zero gives "" and a negative value gives "0000:00:00.00".
    ''' </summary>
    Public Shared Function GetCMIDurationForDurationInSeconds(ByVal ReceivedDuration As Integer) As String
        'Purpose:
        '   Returns a string value to the calling code containing the ReceivedDuration value
        '   in seconds in the hhhh:mm:ss.dd CMI type format.
        'Assumes:
        '   ReceivedDuration is an integer value > 0.  The integer value assumes seconds value.
        'Parameters:
        '       ReceivedDuration - integer value in seconds to be converted into a string value
        '                           in CMI type format
        'Returns:
        '       A string value in CMI type format, for example:
        '       "0000:05:56.00"  "5 Minutes, 56 Seconds"
        '*************************************************************************************
        Dim myFormattedDuration As String = ""
        Dim myMinutes As Integer
        Dim myHours As Integer
        Dim mySeconds As Integer = 0

        ' Zero returns an empty string, while a negative value returns "0000:00:00.00" further
        ' down. A caller checking for the zero time code will not see it for a zero duration.
        If ReceivedDuration = 0 Then
            myFormattedDuration = ""

            Return myFormattedDuration
        Else

            If IsNumeric(ReceivedDuration) = True Then

                ' A negative value skips the conversion and goes to the all-zero time code below.
                If ReceivedDuration > 0 Then

                    myMinutes = 0
                    myHours = 0
                    mySeconds = ReceivedDuration

                    'Transcribe the ReceivedDuration value in seconds to duration in Hour(s), Minutes and
                    'Seconds.  While the seconds value is greater than 60 the code deducts 60 from the 
                    'seconds value and increments the Minutes value by 1.  It then does the same with the
                    'minutes value, deducting 60 from the minutes value and incrementing the Hours value by 1.
                    Do While mySeconds > 60
                        myMinutes = myMinutes + 1
                        mySeconds = mySeconds - 60
                    Loop

                    ' As in the readable version, this turns 120 seconds into 2 minutes and 0
                    ' seconds. Otherwise the result would be 1 minute and 60 seconds, which is out
                    ' of range for the seconds field.
                    If mySeconds = 60 Then
                        'Exactly 60 seconds remain, so they make up one more minute
                        myMinutes = myMinutes + 1
                        mySeconds = 0

                    End If

                    Do While myMinutes > 60
                        myHours = myHours + 1
                        myMinutes = myMinutes - 60
                    Loop

                    ' This carry turns 3600 seconds into "0001:00:00.00" rather than leaving 60 in
                    ' the minutes field.
                    If myMinutes = 60 Then

                        'Exactly 60 minutes remain, so they make up one more hour
                        myHours = myHours + 1
                        myMinutes = 0

                    End If

                    'Format the String
                    If myHours > 0 Then

                        'Add either 3,2, 1 or 0 Zeros to the numeric value before adding the numeric value to the CMI type 
                        'Duration string
                        If myHours < 10 Then

                            'Add 3 zeros in front of numeric value
                            myFormattedDuration = myFormattedDuration & "000" & myHours

                        ElseIf myHours < 100 Then

                            'Add 2 zeros in front of numeric value
                            myFormattedDuration = myFormattedDuration & "00" & myHours

                        ElseIf myHours < 1000 Then

                            'Add 1 zero in front of numeric value
                            myFormattedDuration = myFormattedDuration & "0" & myHours

                        Else

                            'Add 0 Zero in front of numeric value
                            myFormattedDuration = myFormattedDuration & myHours

                        End If

                    Else

                        'Add a 4 zeros to the string
                        myFormattedDuration = myFormattedDuration & "0000"

                    End If

                    'Put a colon after the Hours value
                    myFormattedDuration = myFormattedDuration & ":"

                    'Add the minutes value to the string after the colon but if the value is less than 10 then add
                    'a zero before adding the value
                    If myMinutes > 0 Then

                        ' Minutes here are 1 to 59, so one leading zero for 1 to 9 is enough to
                        ' keep the field at two digits.
                        If myMinutes < 10 Then

                            'Add zero in front of numeric value
                            myFormattedDuration = myFormattedDuration & "0" & myMinutes

                        Else

                            'Add numeric value to string
                            myFormattedDuration = myFormattedDuration & myMinutes

                        End If

                    Else

                        'Add zeros for 0
                        myFormattedDuration = myFormattedDuration & "00"

                    End If

                    'Put a colon after the Minutes value
                    myFormattedDuration = myFormattedDuration & ":"

                    'Add the seconds value to the string after the colon but if the value is less than 10 then add
                    'a zero before adding the value
                    If mySeconds > 0 Then

                        ' Seconds here are 1 to 59, so one leading zero for 1 to 9 keeps the field
                        ' at two digits. Zero is written as "00" in the Else branch.
                        If mySeconds < 10 Then

                            'Add zero in front of numeric value
                            myFormattedDuration = myFormattedDuration & "0" & mySeconds

                        Else

                            'Add numeric value to string
                            myFormattedDuration = myFormattedDuration & mySeconds

                        End If

                    Else

                        'Add zeros for 0
                        myFormattedDuration = myFormattedDuration & "00"

                    End If


                    ' Hours are padded to at least four digits and are never truncated, so the
                    ' hour field widens above 9999. For example, 36000000 seconds is 10000 hours
                    ' and gives "10000:00:00.00". Minutes and seconds are always two digits
                    ' because they were reduced to 0 to 59 above. The hundredths are always ".00"
                    ' because the input is whole seconds.
                    myFormattedDuration = myFormattedDuration & ".00"
                    'eg "0000:59:58.00"
                    Return myFormattedDuration

                Else

                    'ReceivedDuration is a negative value
                    'Therefore parameter is invalid

                    myFormattedDuration = "0000:00:00.00"

                    ' A negative value gives the all-zero time code rather than an empty string,
                    ' unlike zero above.
                    Return myFormattedDuration

                End If

            Else

                'ReceivedDuration is not a numeric value
                'Therefore parameter is invalid

                myFormattedDuration = ""

                Return myFormattedDuration

            End If

        End If

    End Function

#End Region

#Region "Get RSS Summary Date Field Date Formatting"

    '*************************************************************************************
    '*************************************************************************************
    '*************************************************************************************
    Public Shared Function GetRSSFormattedDateForDate(ByVal ReceivedDate As Date) As String
        'Purpose:
        '   To return a date formatted as specified by RSS standards for the SummaryDate field
        'Parameters:
        '       ReceivedDate - the date value to be formatted
        'Returns:
        '       The formatted date string, or an empty string if the date is not valid
        '*************************************************************************************

        Dim myFormattedDate As String = ""
        ' Declared here so the Catch below can name it.
        Dim myException As Exception

        ' For a Date, Nothing is the type's default value, DateTime.MinValue. A date equal to that
        ' value is treated as missing and returns an empty string instead of being formatted.
        ' Every other Date value reaches the formatting step below.
        If ReceivedDate <> Nothing Then

            If IsDate(ReceivedDate) = True Then

                'RSS (Really Simple Syndication) uses RFC 822 date-time specifications.
                'Ref:   http://www.w3.org/Protocols/rfc822/
                '
                'date-time       =  [ day "," ] date time        ; dd mm yy
                '                                               ;  hh:mm:ss zzz
                'day             =  "Mon"  / "Tue" /  "Wed"  / "Thu"
                '                /  "Fri"  / "Sat" /  "Sun"
                'date            =  1*2DIGIT month 2DIGIT        ; day month year
                '                                               ;  e.g. 20 Jun 82
                'month           =  "Jan"  /  "Feb" /  "Mar"  /  "Apr"
                '                /  "May"  /  "Jun" /  "Jul"  /  "Aug"
                '                /  "Sep"  /  "Oct" /  "Nov"  /  "Dec"
                '
                'time            =  hour zone                    ; ANSI and Military
                'hour            =  2DIGIT ":" 2DIGIT [":" 2DIGIT]
                '                                               ; 00:00:00 - 23:59:59
                'zone            =  "UT"  / "GMT"   /  "EST" / "EDT" ; Universal Time
                '                                      ;  North American : UT
                '                /  "MST" / "MDT"	                     ; Mountain:
                '                                      ;  North American : UT
                '                /  "PST" / "PDT"	                     ; Pacific:
                '                                      ;  North American : UT
                '                ;  "CST" / "CDT"	                     ; Central:
                '                                      ;  North American : UT
                '                ;  A "zone" reference should be treated
                '                ;  as an unrecognized zone name, and treated
                '                ;  as "-0000"

                'Converts the date to the format ddd, dd MMM yyyy HH:mm:ss GMT
                Try

                    ' The backslashes escape the comma, the spaces and the colons so they appear
                    ' literally. An unescaped colon would be replaced by the culture's time
                    ' separator. The en-GB culture keeps the day and month abbreviations in
                    ' English whatever the machine's culture is, dd always gives two day digits,
                    ' and HH gives a 24-hour clock from 00 to 23. " GMT" is appended as text only
                    ' and no time zone conversion happens here, so the caller must pass a value
                    ' already in UTC for the label to be true.
                    myFormattedDate = ReceivedDate.ToString("ddd\,\ dd\ MMM\ yyyy\ HH\:mm\:ss", New System.Globalization.CultureInfo("en-GB")) & " GMT"

                Catch myException

                    'Incorrect format for the given received date
                    myFormattedDate = ""

                End Try

            Else

                'Date field not valid
                myFormattedDate = ""

            End If

        Else

            'No date field received
            myFormattedDate = ""

        End If

        ' An empty string is returned for the default Date and for any formatting failure, so
        ' callers should read "" as no date.
        Return myFormattedDate

    End Function

#End Region

#Region "Send UnAuthenticated Plain Text Email"

    ''' <summary>
    ''' Each argument is checked in turn, and the first failing check makes the function return
    ''' False without sending. To, From, the body, the importance and the SMTP server must all be
    ''' non-empty. Display names, the Reply-To address and the subject may be "" but not Nothing.
    ''' Importance must be low, normal or high in any letter case, with surrounding spaces ignored.
    ''' VB's Or does not short-circuit, so IsForenameSurnameValid and IsEmailAddressValid are still
    ''' called for an empty display name or Reply-To address, and the "" test then accepts the value
    ''' whatever they return. The body is sent with two CRLF pairs before and after it, so a
    ''' 2-character body goes out as 10 characters. Building and sending the message are wrapped in
    ''' Try blocks, so failures there end in False.
    ''' </summary>
    Public Shared Function SendUnAuthenticatedPlainTextEmailToEmailAddress_A_WithDisplayName_B_FromEmailAddress_C_WithDisplayName_D_AndReplyToAddress_E_WithDisplayName_F_AndSubject_G_AndImportance_H_AndMessageBody_I_UsingSMTPServer_J_WithAttachments_K(ByVal ReceivedToEmailAddress As String, ByVal ReceivedToDisplayName As String, _
                                                   ByVal ReceivedFromEmailAddress As String, ByVal ReceivedFromDisplayName As String, _
                                                   ByVal ReceivedReplyToEmailAddress As String, ByVal ReceivedReplyToDisplayName As String, _
                                                   ByVal ReceivedMessageSubject As String, ByVal ReceivedImportance As String, _
                                                   ByVal ReceivedMessageBodyString As String, ByVal ReceivedSMTPServerAddress As String, _
                                                   ByVal ReceivedAttachmentsArrayList As ArrayList) As Boolean

        '************************************************************************************************
        'Purpose:   To send an email to the SMTP Server to whom the response consists of just "OK", 
        '           so no acknowledgement or response expected or processed.
        '************************************************************************************************
        'Assumes:   Inputs have been validated already by the calling code.  Each input will be checked 
        '           for validity more fundamentally depending upon the type of data.
        '************************************************************************************************
        'Parameters:    ReceivedToEmailAddress - Who the email is to
        '               ReceivedToDisplayName - the To persons name who the email is for
        '               ReceivedFromEmailAddress - Who the email is from
        '               ReceivedFromDisplayName - the from persons name, either A name or the fully 
        '                                         qualitied name with Forename and Surname
        '               ReceivedReplyToEmailAddress - where the Reply To button in the email client 
        '                                             will reply to
        '               ReceivedReplyToDisplayName - the Reply To persons name
        '               ReceivedMessageSubject - the email subject for the email message
        '               ReceivedImportance - the email importance for the email message
        '               ReceivedMessageBodyString - the email body for the email message
        '               ReceivedSMTPServerAddress - the SMTP Server email address
        '               ReceivedAttachmentsArrayList - an ArrayList containing File Names to be 
        '                                              attached to the email, each file name is a
        '                                              complete directory path and a file name
        '************************************************************************************************
        'Returns:       True - Email sent
        '               False - Couldn't send email
        '************************************************************************************************
        'Throws:        None - exceptions thrown while building or sending the MailMessage are caught
        '               and the function returns False
        '************************************************************************************************

        'Declare local variables
        Dim myEmailSent As Boolean = False


        'Checks whether the ToEmailAddress is nothing, if it is this is an invalid test as this
        'field is mandatory
        If IsNothing(ReceivedToEmailAddress) = False Then

            'Checks whether the ToEmailAddress is blank "", if it is this is an invalid test as this
            'field is mandatory
            If ReceivedToEmailAddress <> "" Then

                'Checks whether the ToEmailAddress conforms to standard email address naming 
                'convensions.  If it doesn't conform then this is an invalid test.
                If IsEmailAddressValid(ReceivedToEmailAddress) = True Then

                    'Checks whether the ToDisplayName is a nothing value, if it is it is an 
                    'invalid test however the field is optional.
                    If (IsNothing(ReceivedToDisplayName) = False) Then

                        'Checks whether the ToDisplayName conforms to naming 
                        'conventions.  If it doesn't conform then this is an invalid test.
                        'If forename is blank then check for this in the second part of the
                        'OR criteria, and if this is the case it is a valid receiver name
                        If (IsForenameSurnameValid(ReceivedToDisplayName) = True) Or _
                            (ReceivedToDisplayName = "") Then

                            'Checks whether the FromEmailAddress is nothing, if it is this is an invalid
                            'test as this field is mandatory
                            If IsNothing(ReceivedFromEmailAddress) = False Then

                                'Checks whether the FromEmailAddress is blank "", if it is this is an 
                                'invalid test as this field is mandatory
                                If ReceivedFromEmailAddress <> "" Then

                                    'Checks whether the FromEmailAddress conforms to standard email 
                                    'address naming convensions.  If it doesn't conform then this is 
                                    'an invalid test.
                                    If IsEmailAddressValid(ReceivedFromEmailAddress) = True Then

                                        'Checks whether the FromDisplayName is a nothing value, if it is it 
                                        'is an invalid test however the field is optional.
                                        If (IsNothing(ReceivedFromDisplayName) = False) Then

                                            'Checks whether the FromDisplayName conforms to forename 
                                            'surname naming conventions.  If it doesn't conform then 
                                            'this is an invalid test.
                                            'If forename is blank then check for this in the second part of 
                                            'the OR criteria, and if this is the case it is a valid sender
                                            'name (it could be an incomplete email address record)
                                            If (IsForenameSurnameValid(ReceivedFromDisplayName) = True) Or _
                                               (ReceivedFromDisplayName = "") Then

                                                'Checks whether the ReplyToEmailAddress is nothing, 
                                                'if it is this is an invalid test as this field is 
                                                'mandatory
                                                If IsNothing(ReceivedReplyToEmailAddress) = False Then

                                                    'Checks whether the ReplyToEmailAddress conforms to 
                                                    'standard email address naming convensions.
                                                    'If it doesn't conform then this is an invalid test.
                                                    'If ReplyToEmailAddress is blank then check for this 
                                                    'in the second part of the OR criteria, and if this 
                                                    'is the case it is an acceptable reply to address.
                                                    If (IsEmailAddressValid(ReceivedReplyToEmailAddress) = True) Or _
                                                       (ReceivedReplyToEmailAddress = "") Then

                                                        'Checks whether the ReplyToDisplayName is a nothing value, 
                                                        'if it is it is an invalid test however the field is 
                                                        'optional.
                                                        If (IsNothing(ReceivedReplyToDisplayName) = False) Then

                                                            'Checks whether the ReplyToDisplayName conforms to 
                                                            'naming conventions.  If it doesn't conform then 
                                                            'this is an invalid test.
                                                            'If forename is blank then check for this in the second part 
                                                            'of the OR criteria, and if this is the case it is a 
                                                            'valid replyto name
                                                            If (IsForenameSurnameValid(ReceivedReplyToDisplayName) = True) Or _
                                                               (ReceivedReplyToDisplayName = "") Then

                                                                'Checks whether the MessageSubject value received is 
                                                                'nothing, if it is then this is invalid
                                                                If (IsNothing(ReceivedMessageSubject) = False) Then

                                                                    'Checks whether the MessageBodyString value is nothing or 
                                                                    'whether it is empty, if either is true then this test 
                                                                    'fails
                                                                    If (IsNothing(ReceivedMessageBodyString) = False) Then

                                                                        ' The body must contain at least one character.
                                                                        ' Unlike the subject, an empty body stops the send.
                                                                        If (ReceivedMessageBodyString <> "") Then

                                                                            'Checks whether the Importance value received is 
                                                                            'nothing, if it is then this is invalid
                                                                            If (IsNothing(ReceivedImportance) = False) Then

                                                                                'Checks whether the Importance value received is 
                                                                                'blank, if it is then this is invalid
                                                                                If (ReceivedImportance <> "") Then

                                                                                    'Checks whether the Importance value received is 
                                                                                    'either one of "low", "normal" or "high", in any 
                                                                                    'case.  No other values are acceptable and so the 
                                                                                    'test fails.
                                                                                    If (ReceivedImportance.Trim.ToLower = "low") Or _
                                                                                       (ReceivedImportance.Trim.ToLower = "normal") Or _
                                                                                       (ReceivedImportance.Trim.ToLower = "high") Then

                                                                                        'Checks whether the SMTPServerAddress is nothing, 
                                                                                        'if it is this is an invalid test as this field is 
                                                                                        'mandatory
                                                                                        If IsNothing(ReceivedSMTPServerAddress) = False Then

                                                                                            'Checks whether the SMTPServerAddress is blank "", 
                                                                                            'if it is this is an invalid test as this field is 
                                                                                            'mandatory
                                                                                            If ReceivedSMTPServerAddress <> "" Then

                                                                                                ' A Nothing list and an empty list are handled
                                                                                                ' differently. Nothing means the message goes out
                                                                                                ' with no attachments. A list with zero items fails
                                                                                                ' the attachment check, and the function returns
                                                                                                ' False without sending anything. A caller with
                                                                                                ' nothing to attach must pass Nothing, not a new
                                                                                                ' empty ArrayList.
                                                                                                Dim myAttachmentsCheck As Boolean = False

                                                                                                'Checks whether the ReceivedAttachmentsArrayList exists 
                                                                                                'in the ArrayList passed to this function.  There is no 
                                                                                                'value in sending 0 items in the ReceivedAttachmentsArrayList
                                                                                                If (IsNothing(ReceivedAttachmentsArrayList) = False) Then

                                                                                                    'Checks whether the single item in the ArrayList passed 
                                                                                                    'to this function contains more that zero items in the 
                                                                                                    'ArrayList
                                                                                                    If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                        'Now check the items in the ArrayList to see if they are
                                                                                                        'valid items for the email to have attached to it
                                                                                                        Dim myCounter As Integer = 0
                                                                                                        ' The failure flag starts False and only a failure
                                                                                                        ' ever sets it to True. One bad entry anywhere in
                                                                                                        ' the list therefore fails the whole attachment
                                                                                                        ' check, even though the loop keeps going to the
                                                                                                        ' end.
                                                                                                        Dim myFileNameInArrayNotValid As Boolean = False

                                                                                                        ' Each item comes out of the ArrayList as an Object.
                                                                                                        ' With Option Strict Off it is converted to a String
                                                                                                        ' where the path and file checks below expect one.
                                                                                                        For myCounter = 0 To ReceivedAttachmentsArrayList.Count - 1

                                                                                                            'Check if the file name is nothing or blank ""
                                                                                                            If (ReceivedAttachmentsArrayList.Item(myCounter) <> Nothing) Then

                                                                                                                ' The checks run from cheapest to most costly:
                                                                                                                ' emptiness first, then the text of the path, then
                                                                                                                ' the end file name, and only then a look on disk
                                                                                                                ' for the file.
                                                                                                                If (ReceivedAttachmentsArrayList.Item(myCounter) <> "") Then

                                                                                                                    'Check if the file path conforms to file naming conventions
                                                                                                                    If (IsFilePathValid(ReceivedAttachmentsArrayList.Item(myCounter))) Then

                                                                                                                        'Check if the filename conforms to file naming 
                                                                                                                        'conventions
                                                                                                                        If (IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(myCounter)))) Then

                                                                                                                            'Check if the file exists at the file path if it 
                                                                                                                            'complies to the criteria right up to this point
                                                                                                                            If (DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(myCounter))) Then

                                                                                                                                'Everything is ok with this file in the ArrayList so 
                                                                                                                                'don't change the value of myFileNameInArrayNotValid
                                                                                                                            Else

                                                                                                                                'File doesn't exist
                                                                                                                                myFileNameInArrayNotValid = True

                                                                                                                            End If

                                                                                                                        Else

                                                                                                                            'File name is not valid
                                                                                                                            myFileNameInArrayNotValid = True

                                                                                                                        End If

                                                                                                                    Else

                                                                                                                        'File path is not valid
                                                                                                                        myFileNameInArrayNotValid = True

                                                                                                                    End If

                                                                                                                Else

                                                                                                                    'File name is blank ""
                                                                                                                    myFileNameInArrayNotValid = True

                                                                                                                End If

                                                                                                            Else

                                                                                                                'Checks whether the file name is nothing
                                                                                                                myFileNameInArrayNotValid = True

                                                                                                            End If

                                                                                                        Next

                                                                                                        If (myFileNameInArrayNotValid = True) Then

                                                                                                            'File doesn't conform to file naming conventions for attachment within E-mail
                                                                                                            myAttachmentsCheck = False

                                                                                                        Else

                                                                                                            'File names conforms to file naming conventions for attachment within E-mail
                                                                                                            myAttachmentsCheck = True

                                                                                                        End If

                                                                                                    Else

                                                                                                        'No value in attached ArrayList so don't send any
                                                                                                        myAttachmentsCheck = False

                                                                                                    End If

                                                                                                Else

                                                                                                    'No attachment reference
                                                                                                    myAttachmentsCheck = True

                                                                                                End If

                                                                                                ' Nothing is built or sent before this point. Every
                                                                                                ' check above returns False before any MailMessage
                                                                                                ' exists.
                                                                                                If (myAttachmentsCheck = True) Then


                                                                                                    ' Exceptions from building the message, including
                                                                                                    ' setting the addresses and the headers, are caught
                                                                                                    ' here and end in False.
                                                                                                    Try

                                                                                                        'Prepare command for sending an email
                                                                                                        Dim myMessage As New MailMessage

                                                                                                        'Set the email recipient
                                                                                                        If ReceivedToDisplayName <> "" Then

                                                                                                            ' With a display name, the address goes in angle
                                                                                                            ' brackets after the name. The name is inserted as
                                                                                                            ' given, so any quoting it needs must already be in
                                                                                                            ' the string.
                                                                                                            myMessage.To = ReceivedToDisplayName & " <" & ReceivedToEmailAddress & ">"

                                                                                                        Else

                                                                                                            ' Without a display name only the bare address is
                                                                                                            ' used, with no angle brackets.
                                                                                                            myMessage.To = ReceivedToEmailAddress

                                                                                                        End If

                                                                                                        'Set the email sender
                                                                                                        If ReceivedFromDisplayName <> "" Then

                                                                                                            ' The sender is built the same way as the recipient:
                                                                                                            ' the name first, then the address in angle
                                                                                                            ' brackets.
                                                                                                            myMessage.From = ReceivedFromDisplayName & " <" & ReceivedFromEmailAddress & ">"

                                                                                                        Else

                                                                                                            myMessage.From = ReceivedFromEmailAddress

                                                                                                        End If

                                                                                                        ' An empty Reply-To address means no Reply-To header
                                                                                                        ' is written at all, and the Reply-To display name
                                                                                                        ' is then ignored even if one was given.
                                                                                                        If ReceivedReplyToEmailAddress <> "" Then

                                                                                                            'Add Header Variables
                                                                                                            'Set the email reply to address
                                                                                                            If ReceivedReplyToDisplayName <> "" Then

                                                                                                                ' Reply-To is added through the Headers collection
                                                                                                                ' in the same "Name <address>" form used for To and
                                                                                                                ' From. The display name is inserted as given, so
                                                                                                                ' any quoting it needs must already be in the
                                                                                                                ' string.
                                                                                                                myMessage.Headers.Add("Reply-To", ReceivedReplyToDisplayName & " <" & ReceivedReplyToEmailAddress & ">")

                                                                                                            Else

                                                                                                                myMessage.Headers.Add("Reply-To", ReceivedReplyToEmailAddress)

                                                                                                            End If

                                                                                                        End If


                                                                                                        ' An empty subject leaves the Subject property unset
                                                                                                        ' rather than assigning an empty string.
                                                                                                        If ReceivedMessageSubject <> "" Then

                                                                                                            'Set the email subject
                                                                                                            myMessage.Subject = ReceivedMessageSubject

                                                                                                        End If

                                                                                                        'Set the email message format
                                                                                                        myMessage.BodyFormat = MailFormat.Text

                                                                                                        'Set the email importance
                                                                                                        If ReceivedImportance.Trim.ToLower = "low" Then

                                                                                                            ' Importance was already limited to these three
                                                                                                            ' words. The same Trim and ToLower are repeated here
                                                                                                            ' so that " High " and "HIGH" both map to
                                                                                                            ' MailPriority.High.
                                                                                                            myMessage.Priority = MailPriority.Low

                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "normal" Then

                                                                                                            myMessage.Priority = MailPriority.Normal

                                                                                                        ElseIf ReceivedImportance.Trim.ToLower = "high" Then

                                                                                                            myMessage.Priority = MailPriority.High

                                                                                                        Else

                                                                                                            myMessage.Priority = MailPriority.Normal

                                                                                                        End If

                                                                                                        'Set the email message body
                                                                                                        myMessage.Body = vbCrLf & vbCrLf & _
                                                                                                                         ReceivedMessageBodyString & _
                                                                                                                         vbCrLf & vbCrLf

                                                                                                        ' The attachments are checked a second time as they
                                                                                                        ' are added. A file that was removed after the first
                                                                                                        ' pass, or whose MailAttachment cannot be built,
                                                                                                        ' stops the send. A single failure cancels the whole
                                                                                                        ' message rather than sending it with fewer
                                                                                                        ' attachments.
                                                                                                        Dim myAttachmentsAddedCheck As Boolean = False

                                                                                                        'Checks whether the ReceivedAttachmentsArrayList exists 
                                                                                                        'in the ArrayList passed to this function.  There is no 
                                                                                                        'value in sending 0 items in the ReceivedAttachmentsArrayList
                                                                                                        If (IsNothing(ReceivedAttachmentsArrayList) = False) Then

                                                                                                            'Checks whether the single item in the ArrayList passed 
                                                                                                            'to this function contains more that zero items in the 
                                                                                                            'ArrayList
                                                                                                            If ReceivedAttachmentsArrayList.Count > 0 Then

                                                                                                                'Now check the items in the ArrayList to see if they are
                                                                                                                'valid items for the email to have attached to it
                                                                                                                Dim myCounter As Integer = 0
                                                                                                                ' The second pass uses a fresh failure flag; the
                                                                                                                ' result of the first pass is not reused here.
                                                                                                                Dim myFileNameInArrayNotValid As Boolean = False

                                                                                                                ' This pass repeats the checks of the first pass in
                                                                                                                ' the same order and attaches each file that passes.
                                                                                                                ' A file accepted by the first pass but rejected
                                                                                                                ' here cancels the send.
                                                                                                                For myCounter = 0 To ReceivedAttachmentsArrayList.Count - 1

                                                                                                                    'Check if the file name is nothing or blank ""
                                                                                                                    If (ReceivedAttachmentsArrayList.Item(myCounter) <> Nothing) Then

                                                                                                                        If (ReceivedAttachmentsArrayList.Item(myCounter) <> "") Then

                                                                                                                            'Check if the file path conforms to file naming conventions
                                                                                                                            If (IsFilePathValid(ReceivedAttachmentsArrayList.Item(myCounter))) Then

                                                                                                                                'Check if the filename conforms to file naming 
                                                                                                                                'conventions
                                                                                                                                If (IsFilenameValid(GetEndFilenameFromCompleteFilePath(ReceivedAttachmentsArrayList.Item(myCounter)))) Then

                                                                                                                                    'Check if the file exists at the file path if it 
                                                                                                                                    'complies to the criteria right up to this point
                                                                                                                                    If (DoesFileExistAtFullServerFilePath(ReceivedAttachmentsArrayList.Item(myCounter))) Then

                                                                                                                                        'Everything is ok with this file in the ArrayList so 
                                                                                                                                        'add it to the Attachments
                                                                                                                                        Try

                                                                                                                                            ' The MailAttachment is built from the full path. An
                                                                                                                                            ' exception here only marks the list as failed.
                                                                                                                                            ' Attachments added before it stay on the message,
                                                                                                                                            ' but the message is never sent, because of the
                                                                                                                                            ' check after the loop.
                                                                                                                                            myMessage.Attachments.Add(New MailAttachment(ReceivedAttachmentsArrayList.Item(myCounter)))

                                                                                                                                        Catch myAttachmentException As Exception

                                                                                                                                            'Attachment error, don't send this file, don't change the 
                                                                                                                                            'myAttachmentsAddedCheck to allow it to be used 
                                                                                                                                            'for checking if pictures should be attached or not
                                                                                                                                            myFileNameInArrayNotValid = True

                                                                                                                                        End Try

                                                                                                                                    Else

                                                                                                                                        'File doesn't exist
                                                                                                                                        myFileNameInArrayNotValid = True

                                                                                                                                    End If

                                                                                                                                Else

                                                                                                                                    'File name is not valid
                                                                                                                                    myFileNameInArrayNotValid = True

                                                                                                                                End If

                                                                                                                            Else

                                                                                                                                'File path is not valid
                                                                                                                                myFileNameInArrayNotValid = True

                                                                                                                            End If

                                                                                                                        Else

                                                                                                                            'File name is blank ""
                                                                                                                            myFileNameInArrayNotValid = True

                                                                                                                        End If

                                                                                                                    Else

                                                                                                                        'Checks whether the file name is nothing
                                                                                                                        myFileNameInArrayNotValid = True

                                                                                                                    End If

                                                                                                                Next

                                                                                                                ' Any failed item in the second pass cancels the
                                                                                                                ' send, even if other files were already attached.
                                                                                                                If (myFileNameInArrayNotValid = True) Then

                                                                                                                    'File doesn't conform to file naming conventions for attachment within E-mail
                                                                                                                    myAttachmentsAddedCheck = False

                                                                                                                Else

                                                                                                                    'File names conforms to file naming conventions for attachment within E-mail
                                                                                                                    myAttachmentsAddedCheck = True

                                                                                                                End If

                                                                                                            Else

                                                                                                                'No value in attached ArrayList so don't send any
                                                                                                                myAttachmentsAddedCheck = False

                                                                                                            End If

                                                                                                        Else

                                                                                                            'No attachment reference
                                                                                                            myAttachmentsAddedCheck = True

                                                                                                        End If

                                                                                                        ' The message is sent only when the second pass over
                                                                                                        ' the attachments found no problem. Otherwise it is
                                                                                                        ' dropped without contacting the server.
                                                                                                        If (myAttachmentsAddedCheck = True) Then

                                                                                                            ' SmtpMail.SmtpServer is a Shared property. The
                                                                                                            ' server set here stays in effect for every later
                                                                                                            ' SmtpMail.Send in the same process, including sends
                                                                                                            ' made from other code. No credentials are set on
                                                                                                            ' the message, so the server must accept the message
                                                                                                            ' from this host without authentication.
                                                                                                            Try

                                                                                                                'Set the SMTP Server
                                                                                                                SyncLock GetType(System.Web.Mail.SmtpMail)
                                                                                                                    SmtpMail.SmtpServer = ReceivedSMTPServerAddress

                                                                                                                    'send an E-mail to the member
                                                                                                                    SmtpMail.Send(myMessage)
                                                                                                                End SyncLock

                                                                                                                'Set the result to true
                                                                                                                myEmailSent = True

                                                                                                            Catch mySMTPException As Exception

                                                                                                                'E-mail not sent therefore set return result to false
                                                                                                                myEmailSent = False

                                                                                                            End Try

                                                                                                        Else

                                                                                                            'Cancel sending of attachments to email
                                                                                                            myEmailSent = False

                                                                                                        End If

                                                                                                    Catch myMessageException As Exception

                                                                                                        'Email not sent
                                                                                                        myEmailSent = False

                                                                                                    End Try

                                                                                                Else

                                                                                                    'Cancel email sending due to wrong file name
                                                                                                    myEmailSent = False

                                                                                                End If

                                                                                            Else

                                                                                                'SMTPServerAddress field not entered correctly or blank
                                                                                                myEmailSent = False

                                                                                            End If

                                                                                        Else

                                                                                            'SMTPServerAddress field nothing
                                                                                            myEmailSent = False

                                                                                        End If

                                                                                    Else

                                                                                        'Importance field not correct
                                                                                        myEmailSent = False

                                                                                    End If

                                                                                Else

                                                                                    'Importance field is blank
                                                                                    myEmailSent = False

                                                                                End If

                                                                            Else

                                                                                'Importance field is nothing
                                                                                myEmailSent = False

                                                                            End If

                                                                        Else

                                                                            'MessageBodyString field is blank
                                                                            myEmailSent = False

                                                                        End If

                                                                    Else

                                                                        'MessageBodyString field is nothing
                                                                        myEmailSent = False

                                                                    End If

                                                                Else

                                                                    'Subject field not correct 
                                                                    myEmailSent = False

                                                                End If

                                                            Else

                                                                'Reply To Naming field failed test
                                                                myEmailSent = False

                                                            End If

                                                        Else

                                                            'Reply To Naming field was nothing
                                                            myEmailSent = False

                                                        End If

                                                    Else

                                                        'Reply To Email field failed test
                                                        myEmailSent = False

                                                    End If

                                                Else

                                                    'Reply to Email field was nothing
                                                    myEmailSent = False

                                                End If

                                            Else

                                                'From Forename Surname field failed test
                                                myEmailSent = False

                                            End If

                                        Else

                                            'From Forename Surname Field is nothing so no value passed both are 
                                            'required together if one is used
                                            myEmailSent = False

                                        End If

                                    Else

                                        'From Email field failed test
                                        myEmailSent = False

                                    End If

                                Else

                                    'From Email field is blank
                                    myEmailSent = False

                                End If

                            Else

                                'From Email field is nothing
                                myEmailSent = False

                            End If

                        Else

                            'Forename Surname field failed test
                            myEmailSent = False

                        End If

                    Else

                        'Forename Surname field was nothing
                        myEmailSent = False

                    End If

                Else

                    'To Email field failed test
                    myEmailSent = False

                End If

            Else

                'To Email field is blank
                myEmailSent = False

            End If

        Else

            'To Email field is nothing
            myEmailSent = False

        End If

        ' True is returned only when SmtpMail.Send completed without throwing. Every other path
        ' leaves the result False.
        Return myEmailSent

    End Function

#End Region

#Region "Create New Directory At Path In Location"

    ''' <summary>
    ''' Creates one new directory, ReceivedDirectoryName, inside a parent that must already exist;
    ''' intermediate directories are not created. A trailing backslash on the parent is removed
    ''' before one is added back, so "c:\docs\" and "c:\docs" both give "c:\docs\new" for the name
    ''' "new", and "c:\" gives "c:\new". A directory or a file that already has the combined path
    ''' gives False. The name must pass IsDirectoryNameValid, and the combined path must also pass
    ''' IsFilePathValid, including its 256-character limit.
    ''' </summary>
    Public Shared Function CreateDirectoryName_A_AtFullServerFilePath_B(ByVal ReceivedDirectoryName As String, ByVal ReceivedDirectoryFullServerFilePath As String) As Boolean

        'Purpose:   Creates a directory at a file path if the file path does not already exist, else 
        '           it won't create the directory
        'Assumes:   Function creates a whole directory location if it doesn't exist, it doesn't just
        '           create the end filename part of the file path.
        'Parameters:    ReceivedDirectoryName - End name of directory file path that needs creating
        '               ReceivedDirectoryFullServerFilePath - Complete directory file path for directory 
        '                                                     to be created
        'Returns:       True - directory file path was created successfully
        '               False - directory file path was not created successfully
        'Throws:        Exception
        '*************************************************************************************************

        'Declare local variables
        Dim myCreateDirectoryName As Boolean = False
        ' Assigned only once every check has passed, and left Nothing until then.
        Dim myDirectory As DirectoryInfo
        ' Declared so the Catch below can reuse it. The caught exception is not passed on, so a
        ' failure to create the directory returns False rather than throwing.
        Dim myException As Exception

        'Check whether the received directory name contains any invalid characters
        'First check that the received directory name is not nothing and not empty
        If (IsNothing(ReceivedDirectoryName) = False) Then

            ' Nothing and "" are rejected before IsDirectoryNameValid is called, so that function
            ' never receives them from here.
            If (ReceivedDirectoryName <> "") Then

                'If the received directory name is not empty or nothing then continue to test the 
                'received directory name
                'Check received directory name conforms to directory naming conventions
                If IsDirectoryNameValid(ReceivedDirectoryName) = True Then

                    'Directory name is valid
                    'Now check that the received directory file path is not nothing or empty
                    If (IsNothing(ReceivedDirectoryFullServerFilePath) = False) Then

                        ' The parent path is checked for its text form first and for existence
                        ' next. A missing parent gives False, because this function will not
                        ' create intermediate directories.
                        If (ReceivedDirectoryFullServerFilePath <> "") Then

                            'If the received directory file path is nothing then continue to test the 
                            'received directory file path
                            'Check received directory file path conforms to directory naming conventions
                            If IsFilePathValid(ReceivedDirectoryFullServerFilePath) = True Then

                                'Directory file path is compliant

                                'Now check that the directory file path exists, if it doesn't we don't
                                'want to add this file
                                If (DoesDirectoryExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath) = True) Then

                                    'Directory file path exists

                                    'Check that the directory file path ends in a backslash or not, 
                                    'it may depend on how the directory file path is passed to 
                                    'this sub/function.
                                    If ReceivedDirectoryFullServerFilePath.Substring(ReceivedDirectoryFullServerFilePath.Length - 1, 1) = "\" Then

                                        'Received directory file path contains a backslash at the end of
                                        'the received directory file path therefore remove it, it
                                        'will be added later
                                        ReceivedDirectoryFullServerFilePath = ReceivedDirectoryFullServerFilePath.Substring(0, ReceivedDirectoryFullServerFilePath.Length - 1)

                                    End If

                                    'Check that new directory name file path complies to file naming
                                    'conventions, must include a leading backslash too when checking
                                    'the directory file path
                                    If IsFilePathValid(ReceivedDirectoryFullServerFilePath & "\" & ReceivedDirectoryName) = True Then

                                        'Check if a directory file path exists, the end directory name
                                        'is not important here
                                        'This check tests that the whole new directory name file path 
                                        'doesn't exist with a directory name at the end, if it exists then 
                                        'this function cannot continue with this test
                                        If (DoesDirectoryExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath & "\" & ReceivedDirectoryName) = False) Then

                                            'Check if the new directory name file path exists with a 
                                            'file name at the end.  This function cannot continue if
                                            'a file path exists with a filename at the end
                                            If (DoesFileExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath & "\" & ReceivedDirectoryName) = False) Then

                                                'Directory file path doesn't already exist or doesn't 
                                                'already exist as a file so continue

                                                'Firstly prepare the new directory for creation
                                                myDirectory = New DirectoryInfo(ReceivedDirectoryFullServerFilePath & "\" & ReceivedDirectoryName)

                                                'Now check that it doesn't exist, and if it already
                                                'does whether it needs to be changed before existing
                                                Try

                                                    'Only create the new directory if it doesn't already exist
                                                    If myDirectory.Exists = False Then

                                                        'Directory name doesn't exist at file path
                                                        myDirectory.Create()

                                                    Else

                                                        'Directory name already exists at file path
                                                        'Do nothing

                                                    End If

                                                    'Directory already created at path or by creation above
                                                    myCreateDirectoryName = True

                                                Catch myException

                                                    'Problem during file processing
                                                    myCreateDirectoryName = False

                                                End Try

                                            Else

                                                'Directory file path already exists as a File already 
                                                'exists and can't be created, so change the end directory name
                                                myCreateDirectoryName = False

                                            End If

                                        Else

                                            'Directory file path already exists so don't create it again
                                            myCreateDirectoryName = False

                                        End If

                                    Else

                                        'Directory file failed naming convention test
                                        myCreateDirectoryName = False

                                    End If

                                Else

                                    'Directory file path doesn't already exist therefore this function 
                                    'won't continue to recreate it
                                    myCreateDirectoryName = False

                                End If

                            Else

                                'Directory file failed naming convention test
                                myCreateDirectoryName = False

                            End If

                        Else

                            'Received directory file path is empty
                            myCreateDirectoryName = False

                        End If

                    Else

                        'Received directory file path is nothing
                        myCreateDirectoryName = False

                    End If

                Else

                    'Directory name was not valid
                    myCreateDirectoryName = False

                End If

            Else

                'Received directory name is empty
                myCreateDirectoryName = False

            End If

        Else

            'Received directory name is nothing
            myCreateDirectoryName = False

        End If

        ' False covers bad input, a missing parent, an existing target and a failed create alike.
        ' The result alone cannot tell a caller why nothing was created.
        Return myCreateDirectoryName

    End Function

#End Region

#Region "Create New Text Filename At Path In Location With Contents"

    ''' <summary>
    ''' Creates a new text file in an existing directory and writes the whole string into it. An
    ''' existing file is never replaced: a file or a directory already at the target path gives
    ''' False. The parent must exist, the name must pass IsFilenameValid, and the combined path must
    ''' pass IsFilePathValid. For example, a 250-character directory path leaves room for a name of
    ''' at most 5 characters after the added backslash.
    ''' </summary>
    Public Shared Function CreateTextFilename_A_AtFullServerFilePath_B_WithContents_C(ByVal ReceivedFilename As String, ByVal ReceivedDirectoryFullServerFilePath As String, ByVal ReceivedCompleteTextFileString As String) As Boolean
        'Purpose:
        '           Creates a filename text file at a file path in the content given, 
        '           even if the contentis empty.
        'Parameters:
        '   ReceivedFilename 
        '               End filename  of directory file path that needs creating
        '   ReceivedDirectoryFullServerFilePath 
        '               Complete directory file path for directory to be created
        '   ReceivedCompleteTextFileString
        '               The text string that receives all the text to be show 
        '               in the file
        'Assumes:
        '           This directory is created at a location that the end user/process can see 
        'Returns:
        '               True - file was created successfully
        '               False - file was not created successfully
        '*************************************************************************************************

        'Declare local variables
        Dim myValidationCheck As Boolean = True
        ' Starts as Nothing so the code after the Try can tell whether CreateText ever returned a
        ' writer.
        Dim myFileContentsWriter As StreamWriter = Nothing

        'Check whether the received directory name contains any invalid characters
        'First check that the received directory name is not nothing and not empty
        If (IsNothing(ReceivedFilename) = False) Then

            ' Nothing and "" are rejected before IsFilenameValid is called, so that function never
            ' receives them from here.
            If (ReceivedFilename <> "") Then

                'If the received directory name is not empty or nothing then continue to test the 
                'received directory name
                'Check received directory name conforms to directory naming conventions
                If IsFilenameValid(ReceivedFilename) = True Then

                    'Directory name is valid
                    'Now check that the received directory file path is not nothing or empty
                    If (IsNothing(ReceivedDirectoryFullServerFilePath) = False) Then

                        If (ReceivedDirectoryFullServerFilePath <> "") Then

                            'If the received directory file path is nothing then continue to test the 
                            'received directory file path
                            'Check received directory file path conforms to directory naming conventions
                            If IsFilePathValid(ReceivedDirectoryFullServerFilePath) = True Then

                                'Directory file path is compliant

                                'Now check that the directory file path exists, if it doesn't we don't
                                'want to add this file
                                If (DoesDirectoryExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath) = True) Then

                                    'Directory file path exists

                                    'Check that the directory file path ends in a backslash or not, 
                                    'it may depend on how the directory file path is passed to 
                                    'this sub/function.
                                    If ReceivedDirectoryFullServerFilePath.Substring(ReceivedDirectoryFullServerFilePath.Length - 1, 1) = "\" Then

                                        'Received directory file path contains a backslash at the end of
                                        'the received directory file path therefore remove it, it
                                        'will be added later
                                        ReceivedDirectoryFullServerFilePath = ReceivedDirectoryFullServerFilePath.Substring(0, ReceivedDirectoryFullServerFilePath.Length - 1)

                                    End If

                                    'Check that new directory name file path complies to file naming
                                    'conventions, must include a leading backslash too when checking
                                    'the directory file path
                                    If IsFilePathValid(ReceivedDirectoryFullServerFilePath & "\" & ReceivedFilename) = True Then

                                        'Check if a file path exists, the end directory name
                                        'is not important here
                                        'This check tests that the whole new filename file path 
                                        'doesn't exist with a filename at the end, if it exists then 
                                        'this function cannot continue with this test
                                        If (DoesFileExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath & "\" & ReceivedFilename) = False) Then

                                            'Filename file doesn't exist at this directory file path

                                            'Check if the new filename file path exists with a 
                                            'file name at the end.  This function cannot continue if
                                            'a file path exists with a filename at the end
                                            If (DoesDirectoryExistAtFullServerFilePath(ReceivedDirectoryFullServerFilePath & "\" & ReceivedFilename) = False) Then

                                                'Directory file path doesn't already exist as a directory
                                                'so can be created as a filename by the system

                                                If IsNothing(ReceivedCompleteTextFileString) = True Then

                                                    'Received text string is nothing
                                                    'Set to text string to empty
                                                    ReceivedCompleteTextFileString = ""

                                                End If

                                                ' File.CreateText writes UTF-8 text and replaces any
                                                ' file already at the path. That is why the checks
                                                ' for an existing file and an existing directory
                                                ' come first. Content that was Nothing was turned
                                                ' into "" above, so the file is still created, just
                                                ' empty.
                                                Try

                                                    'File path doesn't already exist as a file or as a 
                                                    'directory path name so continue to create the text file
                                                    myFileContentsWriter = File.CreateText(ReceivedDirectoryFullServerFilePath & "\" & ReceivedFilename)

                                                    'Write the received text string into the file
                                                    myFileContentsWriter.Write(ReceivedCompleteTextFileString)
                                                    ' Close flushes the buffered text into the file and
                                                    ' releases it. Until then the written text may not
                                                    ' be on disk.
                                                    myFileContentsWriter.Close()

                                                Catch myException As Exception

                                                    'Problem during file processing
                                                    myValidationCheck = False
                                                    ' If Write fails after CreateText succeeded, the
                                                    ' file already exists on disk, possibly empty or
                                                    ' partly written, and the function still returns
                                                    ' False. A False result therefore does not mean that
                                                    ' no file was left behind.
                                                    If IsNothing(myFileContentsWriter) = False Then
                                                        myFileContentsWriter.Close()
                                                    End If

                                                End Try

                                                'End file creation
                                                If IsNothing(myFileContentsWriter) = False Then
                                                    ' Close on a StreamWriter that is already closed
                                                    ' does nothing, so this call is harmless after the
                                                    ' Close in the Try or in the Catch. The writer is
                                                    ' still Nothing if CreateText itself threw, and then
                                                    ' nothing is closed.
                                                    myFileContentsWriter.Close()
                                                End If

                                            Else

                                                'Filename directory file path already exists as a 
                                                'directory path and can't be created, so change 
                                                'the end filename function returns false
                                                myValidationCheck = False


                                            End If

                                        Else

                                            'Filename file path already exists as a file so 
                                            'therefore overwriting of this filename file path
                                            'must be prevented by the function returning false
                                            myValidationCheck = False

                                        End If

                                    Else

                                        'Filename failed file path convention test
                                        myValidationCheck = False

                                    End If

                                Else

                                    'Directory file path doesn't already exist therefore
                                    'this function cannot be used to create a directory
                                    myValidationCheck = False

                                End If

                            Else

                                'Filename failed file path convention test
                                myValidationCheck = False

                            End If

                        Else

                            'Received directory file path is empty
                            myValidationCheck = False

                        End If

                    Else

                        'Received directory file path is nothing
                        myValidationCheck = False

                    End If

                Else

                    'Filename was not valid
                    myValidationCheck = False

                End If

            Else

                'Received filename is empty
                myValidationCheck = False

            End If

        Else

            'Received filename is nothing
            myValidationCheck = False

        End If

        ' Starts True and is set to False by any failed check or by a failed write. True therefore
        ' means the file was created and the text was written and closed without an exception.
        Return myValidationCheck

    End Function

#End Region

End Class
