' Helpers shared by the tests: start the built CommandLineSMTP.exe under mono as a user does.
Public Module TestHelpers

    ''' <summary>Folder of the test's build output, where the referenced CommandLineSMTP.exe lies.</summary>
    Public ReadOnly Property OutputFolder As String
        Get
            Return Path.GetDirectoryName(GetType(GlobalLibraryDLL).Assembly.Location)
        End Get
    End Property

    ''' <summary>Runs "mono CommandLineSMTP.exe arguments" in the working folder, returns the exit code and fills the output.</summary>
    Public Function RunProgram(ByVal Arguments As String, ByRef Output As String, Optional ByVal WorkingFolder As String = Nothing) As Integer
        Dim StartInfo As New ProcessStartInfo("mono", """" & Path.Combine(OutputFolder, "CommandLineSMTP.exe") & """ " & Arguments)
        StartInfo.UseShellExecute = False
        StartInfo.RedirectStandardOutput = True
        StartInfo.RedirectStandardError = True
        StartInfo.WorkingDirectory = If(WorkingFolder, OutputFolder)
        Using RunningProgram As Process = Process.Start(StartInfo)
            Dim ErrorText = RunningProgram.StandardError.ReadToEndAsync()
            Output = RunningProgram.StandardOutput.ReadToEnd()
            RunningProgram.WaitForExit()
            Output &= ErrorText.Result
            Return RunningProgram.ExitCode
        End Using
    End Function

End Module
