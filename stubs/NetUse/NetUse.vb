' Stand-in for Windows' net.exe, which Linux does not have, for the one command that
' GlobalLibraryDLL.GetFullServerFilePathForUNCPath runs: "net use", the list of mapped network
' drives, printed in the layout of Windows' net use with CR LF line ends.
'
'   mono net.exe use
'
' Each mapped drive is a file in ~/.local/share/NetworkConnections, named after the drive letter
' and holding the remote path: a file Z holding \\server\share maps Z: to \\server\share. Put the
' folder of net.exe first on PATH so that the program finds it.
Imports System.IO

Module NetUse

    Function Main(ByVal Arguments() As String) As Integer
        If Arguments.Length <> 1 OrElse Arguments(0).ToLower <> "use" Then
            Console.Error.WriteLine("This stand-in knows only: net use")
            Return 1
        End If
        Dim ConnectionsFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "NetworkConnections")
        Dim Drives As String() = If(Directory.Exists(ConnectionsFolder), Directory.GetFiles(ConnectionsFolder), New String() {})
        If Drives.Length = 0 Then
            Console.Out.Write("There are no entries in the list." & vbCrLf & vbCrLf)
            Return 0
        End If
        Array.Sort(Drives)
        Console.Out.Write(String.Format("{0,-13}{1,-10}{2,-26}{3}", "Status", "Local", "Remote", "Network") & vbCrLf & vbCrLf)
        Console.Out.Write(New String("-"c, 79) & vbCrLf)
        For Each Drive As String In Drives
            Dim Remote As String = File.ReadAllText(Drive).Trim()
            ' As on Windows, a remote path too long for its column pushes the network onto an
            ' indented line of its own.
            If Remote.Length > 25 Then Remote &= vbCrLf & New String(" "c, 49)
            Console.Out.Write(String.Format("{0,-13}{1,-10}{2,-26}{3}", "OK", Path.GetFileName(Drive).ToUpper & ":", Remote, "Microsoft Windows Network") & vbCrLf)
        Next
        Console.Out.Write("The command completed successfully." & vbCrLf & vbCrLf)
        Return 0
    End Function

End Module
