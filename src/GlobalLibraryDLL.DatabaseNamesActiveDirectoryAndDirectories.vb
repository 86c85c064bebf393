' Shared helpers on the GlobalLibraryDLL partial class that check strings meant as database names,
' URLs and SQL Server instance references, read the signed-in Windows identity, list Active
' Directory groups and walk directory trees. The validators work on a lowercased, sometimes
' trimmed, local copy of the input, test it against fixed character lists, and set a single result
' flag to False when any check fails rather than throwing. The combined server-and-instance check
' splits its input on a backslash and passes each half to single-part validators, including
' IsSQLServerInstanceNameValid here. The two directory walkers validate the path first, then call
' themselves for each subdirectory, so their cost grows with the whole tree. None of these methods
' keeps state between calls.
Imports System.IO
Imports System.Math
Imports System.Net.Mail
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.ServiceProcess
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.UI
Imports System.DirectoryServices


Partial Public Class GlobalLibraryDLL
#Region "Variable Validation Subroutines"
    ''' <summary>
    ''' Accepts 1 to 128 characters drawn from lowercase letters, digits, space, hyphen and
    ''' underscore, checked after lowercasing, so uppercase input passes. Leading and trailing
    ''' spaces are refused. For example, "My Db-1" becomes "my db-1" and passes, " mydb" fails on
    ''' its leading space, and "db.name" fails on the dot.
    ''' </summary>
    Public Shared Function IsDatabaseNameValid(ByVal ReceivedDatabaseName As String) As Boolean
        ' Purpose	:	To see whether the given string is valid or not
        ' Input		:	String
        ' Output	:	VB.NET Boolean
        ' Returns	:	True or false

        Dim BooleanAnswer As Boolean = True

        ' In VB a Nothing string compares equal to "", so this test already refuses both null and
        ' empty input; the next test repeats the empty case.
        If ReceivedDatabaseName <> Nothing Then
            If ReceivedDatabaseName <> "" Then
                If ReceivedDatabaseName.Length <= 128 Then
                    ' Lowercasing here is why the allow-list needs only lowercase letters; the
                    ' change affects only the local copy.
                    ReceivedDatabaseName = ReceivedDatabaseName.ToLower
                    ' Do NOT use any other characters other than the ones below.
                    ' This is to prevent the risk of SQL injection.
                    Dim ArrayAllowedCharacters() As String = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z", "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", " ", "-", "_"}
                    Dim Count1 As Integer = 0
                    Dim Count2 As Integer = 0
                    Dim FoundMatch As Integer = 0
                    ' Every character is checked even after a failure, because the loop has no
                    ' early exit; one disallowed character anywhere makes the answer False.
                    For Count2 = 0 To ReceivedDatabaseName.Length - 1
                        FoundMatch = 0
                        For Count1 = 0 To ArrayAllowedCharacters.Length - 1
                            If ReceivedDatabaseName.Substring(Count2, 1) = ArrayAllowedCharacters(Count1) Then
                                ' -1 marks that the current character matched some entry in the
                                ' allow-list; 0 after the inner loop means no entry matched.
                                FoundMatch = -1
                            End If
                        Next
                        If FoundMatch = 0 Then
                            BooleanAnswer = False
                        End If
                    Next
                    ' Runs even when the loop has already failed; the name is at least one
                    ' character long here, so both Substring calls are in range. A
                    ' single-character name " " fails both here and through the space rule.
                    If (ReceivedDatabaseName.Substring(0, 1) <> " ") And (ReceivedDatabaseName.Substring(ReceivedDatabaseName.Length - 1, 1) <> " ") Then
                    Else
                        BooleanAnswer = False
                    End If
                Else
                    BooleanAnswer = False
                End If
            Else
                BooleanAnswer = False
            End If
        Else
            BooleanAnswer = False
        End If

        Return BooleanAnswer

    End Function
    Public Shared Function IsURLValid(ByVal ReceivedURL As String) As Boolean
        ' Purpose	:	To see whether the given string is valid or not
        ' Input		:	String
        ' Output	:	VB.NET Boolean
        ' Returns	:	True or false

        Dim BooleanAnswer As Boolean = True

        If ReceivedURL <> Nothing Then
            If ReceivedURL <> "" Then
                ' Comparing the string with its trimmed form refuses any leading or trailing
                ' whitespace without changing the value that is checked.
                If ReceivedURL = ReceivedURL.Trim Then
                    ReceivedURL = Replace(ReceivedURL.ToLower, "https://", "http://").ToLower

                    If ReceivedURL.Length > 7 Then
                        If ReceivedURL.Substring(0, 7) = "http://" Then
                            ' The checks below only ever clear the flag, so they run in any order
                            ' and each forbidden character is enough to refuse the URL.
                            If ReceivedURL.IndexOf("""") <> -1 Then
                                BooleanAnswer = False
                            End If
                            If ReceivedURL.IndexOf("'") <> -1 Then
                                BooleanAnswer = False
                            End If
                            If ReceivedURL.IndexOf(";") <> -1 Then
                                BooleanAnswer = False
                            End If
                            If ReceivedURL.IndexOf("<") <> -1 Or ReceivedURL.IndexOf(">") <> -1 Then
                                BooleanAnswer = False
                            End If
                            If ReceivedURL.IndexOf(" ") <> -1 Then
                                BooleanAnswer = False
                            End If
                        Else
                            BooleanAnswer = False
                        End If
                    Else
                        BooleanAnswer = False
                    End If
                Else
                    BooleanAnswer = False
                End If
            Else
                BooleanAnswer = False
            End If
        Else
            BooleanAnswer = False
        End If

        Return BooleanAnswer

    End Function
    ''' <summary>
    ''' Accepts a trimmed, lowercased name of at most 16 characters that starts with a letter or
    ''' underscore, uses only letters, digits, "$" and "_", and does not contain the reserved words
    ''' checked at the end.
    ''' </summary>
    Public Shared Function IsSQLServerInstanceNameValid(ByVal ReceivedSQLServerInstanceName As String) As Boolean
        ' Purpose	:	To see whether the given string is valid or not
        ' Input		:	String
        ' Output	:	VB.NET Boolean
        ' Returns	:	True or false

        Dim BooleanAnswer As Boolean = True

        If ReceivedSQLServerInstanceName <> Nothing Then
            If ReceivedSQLServerInstanceName <> "" Then
                ' Surrounding whitespace is trimmed before the checks, so the 16-character cap
                ' applies to the trimmed name, and a name of whitespace alone is refused.
                ReceivedSQLServerInstanceName = ReceivedSQLServerInstanceName.ToLower.Trim
                If ReceivedSQLServerInstanceName <> "" AndAlso ReceivedSQLServerInstanceName.Length <= 16 Then
                    ' The first character must pass IsCharacterAnAlphaCharacter or be an
                    ' underscore, so a name such as "1inst" is refused even though digits are
                    ' allowed later in the name.
                    If IsCharacterAnAlphaCharacter(ReceivedSQLServerInstanceName.Substring(0, 1)) = True Or ReceivedSQLServerInstanceName.Substring(0, 1) = "_" Then
                        ' Do NOT use any other characters other than the ones below.
                        ' This is to prevent the risk of SQL injection.
                        Dim ArrayAllowedCharacters() As String = {"a", "b", "c", "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", "q", "r", "s", "t", "u", "v", "w", "x", "y", "z", "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", "$", "_"}
                        Dim Count1 As Integer = 0
                        Dim Count2 As Integer = 0
                        Dim FoundMatch As Integer = 0
                        ' Same full-scan approach as IsDatabaseNameValid: every character is
                        ' tested, and a single miss clears the flag.
                        For Count2 = 0 To ReceivedSQLServerInstanceName.Length - 1
                            FoundMatch = 0
                            For Count1 = 0 To ArrayAllowedCharacters.Length - 1
                                If ReceivedSQLServerInstanceName.Substring(Count2, 1) = ArrayAllowedCharacters(Count1) Then
                                    FoundMatch = -1
                                End If
                            Next
                            If FoundMatch = 0 Then
                                BooleanAnswer = False
                            End If
                        Next
                        If BooleanAnswer = True Then
                            ' The reserved words are matched anywhere in the name, not only as the
                            ' whole name, so "mydefault1" and "mssqlserver2" are both refused.
                            If ReceivedSQLServerInstanceName.IndexOf("default") = -1 And ReceivedSQLServerInstanceName.IndexOf("mssqlserver") = -1 Then
                                BooleanAnswer = True
                            Else
                                BooleanAnswer = False
                            End If
                        Else
                            BooleanAnswer = False
                        End If
                    Else
                        BooleanAnswer = False
                    End If
                Else
                    BooleanAnswer = False
                End If
            Else
                BooleanAnswer = False
            End If
        Else
            BooleanAnswer = False
        End If

        Return BooleanAnswer

    End Function
    ''' <summary>
    ''' Accepts "server\instance", where the server part must pass the hostname, IP address or
    ''' domain name validator and the instance part must pass IsSQLServerInstanceNameValid. For
    ''' example, "SqlHost\Inst1" becomes "sqlhost\inst1", splits into "sqlhost" and "inst1", and
    ''' each part is checked on its own.
    ''' </summary>
    Public Shared Function IsSQLServerNameWithSQLServerInstanceNameValid(ByVal ReceivedSQLServerNameWithSQLServerInstanceName As String) As Boolean
        ' Purpose	:	To see whether the given string is valid or not
        ' Input		:	String
        ' Output	:	VB.NET Boolean
        ' Returns	:	True or false

        Dim BooleanAnswer As Boolean = True

        If ReceivedSQLServerNameWithSQLServerInstanceName <> Nothing Then
            If ReceivedSQLServerNameWithSQLServerInstanceName <> "" Then
                ReceivedSQLServerNameWithSQLServerInstanceName = ReceivedSQLServerNameWithSQLServerInstanceName.ToLower.Trim
                ' Three characters is the shortest form that can hold a one-character server, the
                ' backslash and a one-character instance, as in "a\b".
                If ReceivedSQLServerNameWithSQLServerInstanceName.Length >= 3 Then
                    If ReceivedSQLServerNameWithSQLServerInstanceName.IndexOf("\") <> -1 Then
                        ' A backslash at either end would leave an empty server or instance part,
                        ' so both ends are checked before splitting.
                        If (ReceivedSQLServerNameWithSQLServerInstanceName.Substring(0, 1) <> "\") And (ReceivedSQLServerNameWithSQLServerInstanceName.Substring(ReceivedSQLServerNameWithSQLServerInstanceName.Length - 1, 1) <> "\") Then
                            Dim StringArray_AllStrings() As String = ReceivedSQLServerNameWithSQLServerInstanceName.Split("\".ToCharArray)
                            ' Exactly two parts means exactly one backslash; "a\b\c" and "a\\b"
                            ' both split into three parts and are refused.
                            If StringArray_AllStrings.Length = 2 Then
                                If StringArray_AllStrings(0) <> Nothing Then
                                    If StringArray_AllStrings(0) <> "" Then
                                        ' Any one of the three validators is enough, so a server
                                        ' may be given as a hostname, an IP address or a domain
                                        ' name.
                                        If IsHostnameValid(StringArray_AllStrings(0)) = True Or IsIPAddressValid(StringArray_AllStrings(0)) = True Or IsDomainNameValid(StringArray_AllStrings(0)) = True Then
                                            If StringArray_AllStrings(1) <> Nothing Then
                                                If StringArray_AllStrings(1) <> "" Then
                                                    ' The instance part is trimmed and lowercased again
                                                    ' inside the called validator, which also applies
                                                    ' the 16-character cap and the reserved-word test.
                                                    If IsSQLServerInstanceNameValid(StringArray_AllStrings(1)) = True Then
                                                        BooleanAnswer = True
                                                    Else
                                                        BooleanAnswer = False
                                                    End If
                                                Else
                                                    BooleanAnswer = False
                                                End If
                                            Else
                                                BooleanAnswer = False
                                            End If
                                        Else
                                            BooleanAnswer = False
                                        End If
                                    Else
                                        BooleanAnswer = False
                                    End If
                                Else
                                    BooleanAnswer = False
                                End If
                            Else
                                BooleanAnswer = False
                            End If
                        Else
                            BooleanAnswer = False
                        End If
                    Else
                        BooleanAnswer = False
                    End If
                Else
                    BooleanAnswer = False
                End If
            Else
                BooleanAnswer = False
            End If
        Else
            BooleanAnswer = False
        End If

        Return BooleanAnswer

    End Function
    Public Shared Function GetCurrentUserFullyQualifiedUsername() As String
        ' Purpose	:	To get the current user's fully qualified username (for example, user "username" that logged in to the windows domain "DOMAIN" will return "DOMAIN\username")
        ' Input		:	N/A
        ' Output	:	String
        ' Returns	:	String

        Dim StringAnswer As String = ""
        Dim CurrentUserUserDomainName As String = ""
        Dim CurrentUsername As String = ""

        Try
            CurrentUserUserDomainName = System.Environment.UserDomainName.ToString
            If CurrentUserUserDomainName <> "" Then
                CurrentUserUserDomainName = CurrentUserUserDomainName & "\"
            Else
                CurrentUserUserDomainName = ""
            End If
        Catch ex As Exception
            CurrentUserUserDomainName = ""
        End Try
        Try
            CurrentUsername = System.Environment.UserName.ToString
        Catch ex As Exception
            CurrentUsername = ""
        End Try

        ' Without a username the result is empty even when a domain was read, so callers never get
        ' a lone "DOMAIN\".
        If CurrentUsername <> "" Then
            StringAnswer = CurrentUserUserDomainName & CurrentUsername
        Else
            StringAnswer = ""
        End If

        Return StringAnswer

    End Function
    ''' <summary>
    ''' Binds to the directory for the given domain with the supplied credentials and returns the
    ''' sorted, de-duplicated names of all group objects found. Returns Nothing both for invalid
    ''' input and when no group is found, so callers cannot tell the two apart. Binding and search
    ''' errors are not caught here and reach the caller.
    ''' </summary>
    Public Shared Function GetAllActiveDirectoryGroupsForDomainName_A_UsingFullyQualifiedUsername_B_WithPassword_C(ByVal ReceivedDomainName As String, ByVal ReceivedFullyQualifiedUsername As String, ByVal ReceivedPassword As String) As ArrayList
        ' Purpose	:	To get all active directory groups for a given domain name, using a given fully qualified username with its password
        ' Input		:	(String, String, String)
        ' Output	:	ArrayList
        ' Returns	:	ArrayList

        Dim ArrayListAnswer As New ArrayList
        Dim DirectoryEntryObject As DirectoryEntry
        Dim DirectorySearcherObject As DirectorySearcher
        Dim CurrentSearchResult As SearchResult

        If ReceivedDomainName <> Nothing Then
            If ReceivedDomainName <> "" Then
                ' Appending ".co.uk" lets the domain validator check a bare label; for example,
                ' "corp" is tested as "corp.co.uk". The suffix is used only for this check and
                ' never reaches the LDAP path.
                If IsDomainNameValid(ReceivedDomainName.ToLower & ".co.uk") = True Then
                    If ReceivedFullyQualifiedUsername <> Nothing Then
                        If ReceivedFullyQualifiedUsername <> "" Then
                            If ReceivedFullyQualifiedUsername.IndexOf(" ") = -1 And ReceivedFullyQualifiedUsername.IndexOf(vbTab) = -1 And ReceivedFullyQualifiedUsername.IndexOf(vbCrLf) = -1 And ReceivedFullyQualifiedUsername.IndexOf(vbCr) = -1 And ReceivedFullyQualifiedUsername.IndexOf(vbLf) = -1 Then
                                If ReceivedPassword <> Nothing Then
                                    If ReceivedPassword <> "" Then
                                        DirectoryEntryObject = New DirectoryEntry("LDAP://" & ReceivedDomainName.ToUpper)
                                        DirectoryEntryObject.Username = ReceivedFullyQualifiedUsername
                                        DirectoryEntryObject.Password = ReceivedPassword
                                        DirectorySearcherObject = New DirectorySearcher
                                        DirectorySearcherObject.SearchRoot = DirectoryEntryObject
                                        ' Only group objects are matched; the searcher's scope is
                                        ' left at its default.
                                        DirectorySearcherObject.Filter = "objectClass=group"
                                        For Each CurrentSearchResult In DirectorySearcherObject.FindAll
                                            If CurrentSearchResult.Properties.Count > 0 Then
                                                ' Only the first value of each result's "name"
                                                ' property is used, and Contains keeps duplicates
                                                ' out, so each name appears once however many
                                                ' results share it.
                                                If Not ArrayListAnswer.Contains(CurrentSearchResult.Properties("name").Item(0).ToString) Then
                                                    ArrayListAnswer.Add(CurrentSearchResult.Properties("name").Item(0).ToString)
                                                End If
                                            End If
                                        Next
                                        If ArrayListAnswer.Count > 0 Then
                                            ' Sorting uses ArrayList's default comparer over the
                                            ' name strings, so output order does not depend on the
                                            ' directory's return order.
                                            ArrayListAnswer.Sort()
                                        Else
                                            ArrayListAnswer = Nothing
                                        End If
                                    Else
                                        ArrayListAnswer = Nothing
                                    End If
                                Else
                                    ArrayListAnswer = Nothing
                                End If
                            Else
                                ArrayListAnswer = Nothing
                            End If
                        Else
                            ArrayListAnswer = Nothing
                        End If
                    Else
                        ArrayListAnswer = Nothing
                    End If
                Else
                    ArrayListAnswer = Nothing
                End If
            Else
                ArrayListAnswer = Nothing
            End If
        Else
            ArrayListAnswer = Nothing
        End If

        Return ArrayListAnswer

    End Function
    ''' <summary>
    ''' Returns the total byte size of all files in the directory and, recursively, in every
    ''' subdirectory. Any invalid, missing or unreadable path gives 0 instead of an error.
    ''' </summary>
    Public Shared Function GetSizeOfDirectoryAtFullServerFilePath(ByVal ReceivedFullServerFilePath As String) As Long
        ' Purpose	:	To get the size of all files in a server with a directory with a given full server file path (for example, "c:\directory" will return the size of all files within such directory)
        ' Input		:	String
        ' Output	:	VB.NET Long
        ' Returns	:	Long (.NET Int64)

        Dim LongAnswer As Long = 0

        If ReceivedFullServerFilePath <> Nothing Then
            If ReceivedFullServerFilePath <> "" Then
                If IsFilePathValid(ReceivedFullServerFilePath) Then
                    If DoesDirectoryExistAtFullServerFilePath(ReceivedFullServerFilePath) Then
                        ' A single trailing backslash is dropped before building the
                        ' DirectoryInfo; the path is known to be non-empty here, so the Substring
                        ' calls are in range.
                        If ReceivedFullServerFilePath.Substring(ReceivedFullServerFilePath.Length - 1, 1) = "\" Then ReceivedFullServerFilePath = ReceivedFullServerFilePath.Substring(0, ReceivedFullServerFilePath.Length - 1)
                        Dim ReceivedDirectoryInfo As System.IO.DirectoryInfo
                        ReceivedDirectoryInfo = New System.IO.DirectoryInfo(ReceivedFullServerFilePath)
                        Dim files As System.IO.FileInfo()
                        Dim dirs As System.IO.DirectoryInfo()

                        ' An exception anywhere at this level, for example when a listing is
                        ' denied, discards the total already gathered at this level and returns 0.
                        ' Each recursive call catches its own errors, so an unreadable
                        ' subdirectory adds 0 and its siblings are still counted.
                        Try
                            If ReceivedDirectoryInfo.Exists Then
                                files = ReceivedDirectoryInfo.GetFiles()

                                Dim Count As Integer = 0
                                Dim CurrentFileInfo As System.IO.FileInfo

                                For Count = 0 To files.Length - 1
                                    CurrentFileInfo = files(Count)
                                    ' Sums FileInfo.Length in a Long, so totals beyond the Integer
                                    ' range do not overflow.
                                    LongAnswer = LongAnswer + CurrentFileInfo.Length
                                Next

                                dirs = ReceivedDirectoryInfo.GetDirectories()

                                Dim CurrentDirectoryInfo As System.IO.DirectoryInfo

                                For Count = 0 To dirs.Length - 1
                                    CurrentDirectoryInfo = dirs(Count)
                                    ' Each subdirectory is measured by calling this function again
                                    ' on its full path, which repeats the validation and existence
                                    ' checks at every level. For example, a folder holding files
                                    ' of 100 and 50 bytes plus a subfolder holding one 30-byte
                                    ' file totals 180.
                                    LongAnswer = LongAnswer + GetSizeOfDirectoryAtFullServerFilePath(CurrentDirectoryInfo.FullName)
                                Next
                            Else
                                LongAnswer = 0
                            End If
                        Catch ex As Exception
                            LongAnswer = 0
                        End Try
                    Else
                        LongAnswer = 0
                    End If
                Else
                    LongAnswer = 0
                End If
            Else
                LongAnswer = 0
            End If
        Else
            LongAnswer = 0
        End If

        Return LongAnswer

    End Function
    ''' <summary>
    ''' Returns the paths of all files and subdirectories under the given directory, walked
    ''' depth-first. For example, "c:\d" holding "a.txt" and "sub\b.txt" gives "c:\d\a.txt",
    ''' "c:\d\sub" and "c:\d\sub\b.txt". An existing empty directory gives an empty list, while
    ''' invalid or missing input gives Nothing.
    ''' </summary>
    Public Shared Function GetAllFilePathsInFullServerFilePath(ByVal ReceivedFullServerFilePath As String) As ArrayList
        ' Purpose	:	To get all filepaths in a directory with a given full server file path (for example, "c:\directory" will return the filepaths of all files within such directory)
        ' Input		:	String
        ' Output	:	ArrayList
        ' Returns	:	ArrayList

        Dim ArrayListAnswer As New ArrayList

        If ReceivedFullServerFilePath <> Nothing Then
            If ReceivedFullServerFilePath <> "" Then
                If IsFilePathValid(ReceivedFullServerFilePath) Then
                    If DoesDirectoryExistAtFullServerFilePath(ReceivedFullServerFilePath) Then
                        If ReceivedFullServerFilePath.Substring(ReceivedFullServerFilePath.Length - 1, 1) = "\" Then ReceivedFullServerFilePath = ReceivedFullServerFilePath.Substring(0, ReceivedFullServerFilePath.Length - 1)
                        Dim ReceivedDirectoryInfo As System.IO.DirectoryInfo
                        ReceivedDirectoryInfo = New System.IO.DirectoryInfo(ReceivedFullServerFilePath)
                        Dim files As System.IO.FileInfo()
                        Dim dirs As System.IO.DirectoryInfo()

                        Try
                            If ReceivedDirectoryInfo.Exists Then
                                files = ReceivedDirectoryInfo.GetFiles()

                                Dim Count As Integer = 0
                                Dim CurrentFileInfo As System.IO.FileInfo

                                ' All files of this level are added in the order GetFiles returns
                                ' them, before any subdirectory entries.
                                For Count = 0 To files.Length - 1
                                    CurrentFileInfo = files(Count)
                                    ArrayListAnswer.Add(ReceivedFullServerFilePath & "\" & CurrentFileInfo.Name.ToString)
                                Next

                                dirs = ReceivedDirectoryInfo.GetDirectories()

                                Dim CurrentDirectoryInfo As System.IO.DirectoryInfo

                                For Count = 0 To dirs.Length - 1
                                    CurrentDirectoryInfo = dirs(Count)
                                    ' A subdirectory's own path goes in just before its contents,
                                    ' so the list mixes directory and file paths, and callers must
                                    ' tell them apart themselves.
                                    ArrayListAnswer.Add(CurrentDirectoryInfo.FullName.ToString)
                                    ' If the recursive call fails it returns Nothing, and
                                    ' ArrayList.AddRange throws on Nothing. That exception is
                                    ' caught below and makes this level Nothing too, so one
                                    ' unreadable subdirectory turns the whole result into Nothing.
                                    ArrayListAnswer.AddRange(GetAllFilePathsInFullServerFilePath(CurrentDirectoryInfo.FullName.ToString))
                                Next
                            Else
                                ArrayListAnswer = Nothing
                            End If
                        Catch ex As Exception
                            ' Any exception while listing this level replaces the partly built
                            ' list with Nothing, so callers receive either a complete list or
                            ' none.
                            ArrayListAnswer = Nothing
                        End Try
                    Else
                        ArrayListAnswer = Nothing
                    End If
                Else
                    ArrayListAnswer = Nothing
                End If
            Else
                ArrayListAnswer = Nothing
            End If
        Else
            ArrayListAnswer = Nothing
        End If

        Return ArrayListAnswer

    End Function
#End Region

End Class
