' Job L3: files and folders through GlobalLibraryDLL, with Windows-form paths in a temporary
' working folder. On Linux such a path is the name of one entry of the working folder: "C:\Data\a.txt"
' is a file of that name beside the folder "C:\Data", not inside it (PLATFORM.md, Paths).
Public Class FileTests

    <Fact>
    Public Sub L3_CreateReadCopyMoveDeleteAndInspectFiles()
        ' Relative paths such as "C:\Data" resolve inside this new folder, so tests don't touch
        ' each other's files.
        Environment.CurrentDirectory = NewWorkingFolder()
        ' The library creates folders only inside a parent that exists, so the "C:" entry is made
        ' first.
        Directory.CreateDirectory("C:")
        ' The folder named by the first argument is made inside the path given second, giving
        ' "C:\Data".
        Assert.True(GlobalLibraryDLL.CreateDirectoryName_A_AtFullServerFilePath_B("Data", "C:"))
        Assert.True(GlobalLibraryDLL.CreateDirectoryName_A_AtFullServerFilePath_B("Archive", "C:\Data"))
        ' The file named first is created in the folder given second, with the third argument as
        ' its text; reading it back returns the CRLF unchanged.
        Assert.True(GlobalLibraryDLL.CreateTextFilename_A_AtFullServerFilePath_B_WithContents_C("Report.txt", "C:\Data", "Line one" & vbCrLf & "Line two"))
        Assert.Equal("Line one" & vbCrLf & "Line two", GlobalLibraryDLL.GetCompleteTextFileInStringFormatAtFullServerFilePath("C:\Data\Report.txt"))
        ' The end filename is the text after the last backslash.
        Assert.Equal("Report.txt", GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath("C:\Data\Report.txt"))

        ' The target is a folder; the copy keeps the source's file name inside it.
        Assert.True(GlobalLibraryDLL.CopyFileAtFullServerFilePath_A_To_FullServerFilePath_B("C:\Data\Report.txt", "C:\Data\Archive"))
        Assert.Equal("Line one" & vbCrLf & "Line two", File.ReadAllText("C:\Data\Archive\Report.txt"))
        Assert.True(GlobalLibraryDLL.DeleteFileAtFullServerFilePath("C:\Data\Archive\Report.txt"))
        Assert.False(File.Exists("C:\Data\Archive\Report.txt"))
        ' Unlike the copy before it, the move leaves no source file.
        Assert.True(GlobalLibraryDLL.MoveFileAtFullServerFilePath_A_To_FullServerFilePath_B("C:\Data\Report.txt", "C:\Data\Archive"))
        Assert.False(File.Exists("C:\Data\Report.txt"))
        Assert.True(File.Exists("C:\Data\Archive\Report.txt"))

        Dim Created As DateTime = GlobalLibraryDLL.GetFileCreatedDateTimeForFileAtFullServerFilePath("C:\Data\Archive\Report.txt")
        Dim Modified As DateTime = GlobalLibraryDLL.GetFileModifiedDateTimeForFileAtFullServerFilePath("C:\Data\Archive\Report.txt")
        ' The file was written moments ago, so its modification time lies within the last minute.
        Assert.InRange(Modified, DateTime.Now.AddMinutes(-1), DateTime.Now)
        Assert.Equal(File.GetCreationTime("C:\Data\Archive\Report.txt"), Created)

        ' The size, the listing and the emptying work on what lies inside the folder.
        File.WriteAllText(Path.Combine("C:\Data", "a.txt"), "12345")
        File.WriteAllText(Path.Combine("C:\Data", "b.txt"), "123")
        ' 5 bytes in a.txt plus 3 in b.txt give 8. The 18-byte archived Report.txt has a backslash
        ' name, so it lies beside the folder and is not counted.
        Assert.Equal(8L, GlobalLibraryDLL.GetSizeOfDirectoryAtFullServerFilePath("C:\Data"))
        ' The listing gives paths in backslash form, though the files were made with Path.Combine.
        ' Its order is not fixed, so it is sorted before comparing.
        Dim Listed As ArrayList = GlobalLibraryDLL.GetAllFilePathsInFullServerFilePath("C:\Data")
        Listed.Sort()
        Assert.Equal({"C:\Data\a.txt", "C:\Data\b.txt"}, Listed.ToArray())

        ' A trailing backslash on the folder path is accepted.
        Assert.True(GlobalLibraryDLL.DeleteDirectoryAtFullServerFilePath("C:\Data\Archive\"))
        Assert.False(Directory.Exists("C:\Data\Archive"))

        ' The built program file carries version information, which a plain text file lacks.
        File.Copy(Path.Combine(OutputFolder, "CommandLineSMTP.exe"), "C:\CommandLineSMTP.exe")
        Assert.Equal("1.0.0.0", GlobalLibraryDLL.GetVersionInfoFromFileAtFullServerFilePath("C:\CommandLineSMTP.exe"))
    End Sub

    <Fact>
    Public Sub L3_ExistingMissingOrBadPathsGiveFalseAndNothingIsOverwritten()
        Environment.CurrentDirectory = NewWorkingFolder()
        Directory.CreateDirectory("C:\Data")
        Directory.CreateDirectory("C:\Out")
        File.WriteAllText("C:\Data\Report.txt", "new")
        File.WriteAllText("C:\Out\Report.txt", "old")
        ' An existing file of that name makes creation fail, and its text stays as it was.
        Assert.False(GlobalLibraryDLL.CreateTextFilename_A_AtFullServerFilePath_B_WithContents_C("Report.txt", "C:\Data", "other"))
        Assert.Equal("new", File.ReadAllText("C:\Data\Report.txt"))
        ' Copy and move both refuse when the target folder already holds a file of that name;
        ' neither the target nor the source changes.
        Assert.False(GlobalLibraryDLL.CopyFileAtFullServerFilePath_A_To_FullServerFilePath_B("C:\Data\Report.txt", "C:\Out"))
        Assert.False(GlobalLibraryDLL.MoveFileAtFullServerFilePath_A_To_FullServerFilePath_B("C:\Data\Report.txt", "C:\Out"))
        Assert.Equal("old", File.ReadAllText("C:\Out\Report.txt"))
        Assert.True(File.Exists("C:\Data\Report.txt"))

        ' Folder creation fails when the name already exists, when the parent is missing, or when
        ' the name holds "?".
        Assert.False(GlobalLibraryDLL.CreateDirectoryName_A_AtFullServerFilePath_B("Out", "C:"))
        Assert.False(GlobalLibraryDLL.CreateDirectoryName_A_AtFullServerFilePath_B("New", "C:\Missing"))
        Assert.False(GlobalLibraryDLL.CreateDirectoryName_A_AtFullServerFilePath_B("Bad?Name", "C:\Data"))
        ' A 250-character folder name that doesn't exist gives False rather than an exception.
        Assert.False(GlobalLibraryDLL.CreateTextFilename_A_AtFullServerFilePath_B_WithContents_C("Report.txt", "C:\" & New String("a"c, 250), "x"))
        ' A missing source, a missing target folder, a missing file and a missing folder each give
        ' False.
        Assert.False(GlobalLibraryDLL.CopyFileAtFullServerFilePath_A_To_FullServerFilePath_B("C:\Data\Missing.txt", "C:\Out"))
        Assert.False(GlobalLibraryDLL.MoveFileAtFullServerFilePath_A_To_FullServerFilePath_B("C:\Data\Report.txt", "C:\Missing"))
        Assert.False(GlobalLibraryDLL.DeleteFileAtFullServerFilePath("C:\Data\Missing.txt"))
        Assert.False(GlobalLibraryDLL.DeleteDirectoryAtFullServerFilePath("C:\Missing"))
        ' A missing file reads as "".
        Assert.Equal("", GlobalLibraryDLL.GetCompleteTextFileInStringFormatAtFullServerFilePath("C:\Data\Missing.txt"))
        ' A path ending in a backslash has no end filename.
        Assert.Equal("", GlobalLibraryDLL.GetEndFilenameFromCompleteFilePath("C:\Data\"))
        ' A text file has no version information, so the result is "".
        Assert.Equal("", GlobalLibraryDLL.GetVersionInfoFromFileAtFullServerFilePath("C:\Data\Report.txt"))
        ' A missing file gives the default DateTime rather than an exception.
        Assert.Equal(New DateTime, GlobalLibraryDLL.GetFileModifiedDateTimeForFileAtFullServerFilePath("C:\Data\Missing.txt"))

        Directory.CreateDirectory("C:\Empty")
        ' Emptying an already empty folder succeeds and leaves it listing zero files.
        Assert.True(GlobalLibraryDLL.EmptyDirectoryAtFullServerFilePath("C:\Empty"))
        Assert.Equal(0, GlobalLibraryDLL.GetAllFilePathsInFullServerFilePath("C:\Empty").Count)
        Assert.False(GlobalLibraryDLL.EmptyDirectoryAtFullServerFilePath("C:\Missing"))
        Assert.Equal(0L, GlobalLibraryDLL.GetSizeOfDirectoryAtFullServerFilePath("C:\Missing"))
        ' A missing folder lists as Nothing, not as an empty list, while its size is 0.
        Assert.Null(GlobalLibraryDLL.GetAllFilePathsInFullServerFilePath("C:\Missing"))
        ' A drive path that is not UNC gives "".
        Assert.Equal("", GlobalLibraryDLL.GetFullServerFilePathForUNCPath("C:\Data"))
    End Sub

    <Fact>
    Public Sub L3_UNCPathsOnMappedNetworkDrives()
        ' The net.exe stand-in (stubs/NetUse), built beside the tests, lists the drives mapped in its folder.
        Environment.SetEnvironmentVariable("PATH", OutputFolder & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        ' Each file here is named for a drive letter and holds the UNC path mapped to it; the
        ' Finally block removes them.
        Dim ConnectionsFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "NetworkConnections")
        Directory.CreateDirectory(ConnectionsFolder)
        Try
            File.WriteAllText(Path.Combine(ConnectionsFolder, "Y"), "\\server\share")
            File.WriteAllText(Path.Combine(ConnectionsFolder, "Z"), "\\server\share\dir")
            ' A remote path longer than its column puts the network on a line of its own.
            File.WriteAllText(Path.Combine(ConnectionsFolder, "W"), "\\fileserver\departments\sales")
            ' Two mappings cover this path. The deeper one, Z, wins, and the rest of the path
            ' follows the drive letter: the remaining "a.txt" becomes "Z:\a.txt".
            Assert.Equal("Z:\a.txt", GlobalLibraryDLL.GetFullServerFilePathForUNCPath("\\server\share\dir\a.txt"))
            ' Only Y's share covers this path.
            Assert.Equal("Y:\b.txt", GlobalLibraryDLL.GetFullServerFilePathForUNCPath("\\server\share\b.txt"))
            Assert.Equal("W:\q1.xls", GlobalLibraryDLL.GetFullServerFilePathForUNCPath("\\fileserver\departments\sales\q1.xls"))
            ' No mapping covers a different share.
            Assert.Equal("", GlobalLibraryDLL.GetFullServerFilePathForUNCPath("\\server\other\b.txt"))
            ' "\\server\shareold" begins with Y's text but is not under it, so a match must end at
            ' a backslash.
            Assert.Equal("", GlobalLibraryDLL.GetFullServerFilePathForUNCPath("\\server\shareold\b.txt"))
        Finally
            ' Removing the mappings even after a failed assertion keeps them from leaking into
            ' other tests and into the check below.
            For Each Drive As String In {"W", "Y", "Z"}
                File.Delete(Path.Combine(ConnectionsFolder, Drive))
            Next
        End Try
        ' Once the mappings are gone, the same path that gave Y gives "", so the lookup reflects
        ' the mappings at the time of the call.
        Assert.Equal("", GlobalLibraryDLL.GetFullServerFilePathForUNCPath("\\server\share\b.txt"))
    End Sub

End Class
