Imports System.Threading

' The tests share ports (the stand-ins) and the working folder, so they run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Helpers shared by the tests: start the built CommandLineSMTP.exe under mono as a user does, and
' the SMTP stand-in from stubs/ that it sends to.
Public Module TestHelpers

    ''' <summary>Folder of the test's build output, where CommandLineSMTP.exe and SmtpServer.exe lie.</summary>
    Public ReadOnly Property OutputFolder As String
        Get
            Return AppDomain.CurrentDomain.BaseDirectory
        End Get
    End Property

    ''' <summary>The checkout's stubs folder.</summary>
    Public ReadOnly Property StubsFolder As String
        Get
            Return Path.GetFullPath(Path.Combine(OutputFolder, "..", "..", "..", "..", "stubs"))
        End Get
    End Property

    ''' <summary>The certificate that stubs/make-certificate.sh made and Mono trusts.</summary>
    Public ReadOnly Property CertificatePath As String
        Get
            Return Path.Combine(StubsFolder, "certificate", "localhost.pfx")
        End Get
    End Property

    ''' <summary>Runs a command, waits for it and fails the test when it fails.</summary>
    Public Sub RunCommand(ByVal FileName As String, ByVal Arguments As String)
        Using Command As Process = Process.Start(New ProcessStartInfo(FileName, Arguments) With {.UseShellExecute = False})
            Command.WaitForExit()
            If Command.ExitCode <> 0 Then Throw New InvalidOperationException(FileName & " " & Arguments & " exited with " & Command.ExitCode)
        End Using
    End Sub

    ''' <summary>A new empty folder under the system's temporary folder.</summary>
    Public Function NewWorkingFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "clsmtp-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>Runs "mono CommandLineSMTP.exe arguments" in the working folder, returns the exit code and fills the output.</summary>
    Public Function RunProgram(ByVal Arguments As String, ByRef Output As String, Optional ByVal WorkingFolder As String = Nothing, Optional ByVal EventLogFolder As String = Nothing) As Integer
        Dim StartInfo As New ProcessStartInfo("mono", """" & Path.Combine(OutputFolder, "CommandLineSMTP.exe") & """ " & Arguments)
        StartInfo.UseShellExecute = False
        StartInfo.RedirectStandardOutput = True
        StartInfo.RedirectStandardError = True
        StartInfo.WorkingDirectory = If(WorkingFolder, OutputFolder)
        If EventLogFolder IsNot Nothing Then StartInfo.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & EventLogFolder
        Using RunningProgram As Process = Process.Start(StartInfo)
            Dim ErrorText = RunningProgram.StandardError.ReadToEndAsync()
            Output = RunningProgram.StandardOutput.ReadToEnd()
            RunningProgram.WaitForExit()
            Output &= ErrorText.Result
            Return RunningProgram.ExitCode
        End Using
    End Function

End Module

''' <summary>The SMTP stand-in (stubs/SmtpServer) started on a port of 127.0.0.1, with the certificate and the user bob/secret.</summary>
Public NotInheritable Class SmtpStandIn
    Implements IDisposable

    Public ReadOnly Folder As String = NewWorkingFolder()
    Private ReadOnly Lines As New List(Of String)
    Private ReadOnly Server As Process

    Public Sub New(ByVal Port As Integer)
        Dim StartInfo As New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}"" ""{3}"" bob secret", Path.Combine(OutputFolder, "SmtpServer.exe"), Port, Folder, CertificatePath))
        StartInfo.UseShellExecute = False
        StartInfo.RedirectStandardOutput = True
        Server = Process.Start(StartInfo)
        Dim FirstLine As String = Server.StandardOutput.ReadLine()
        If FirstLine Is Nothing OrElse Not FirstLine.StartsWith("Listening") Then
            Dispose()
            Throw New InvalidOperationException("SMTP stand-in did not start on port " & Port)
        End If
        Dim LineReader As New Thread(Sub()
                                         Dim Line As String = Server.StandardOutput.ReadLine()
                                         While Line IsNot Nothing
                                             SyncLock Lines
                                                 Lines.Add(Line)
                                             End SyncLock
                                             Line = Server.StandardOutput.ReadLine()
                                         End While
                                     End Sub)
        LineReader.IsBackground = True
        LineReader.Start()
    End Sub

    ''' <summary>The stand-in's line for each message received so far ("From ... to ...; AUTH user: ...; TLS: ...; file: ..."), waiting up to ten seconds for the count.</summary>
    Public Function Received(Optional ByVal Count As Integer = 1) As List(Of String)
        Dim Deadline As DateTime = DateTime.Now.AddSeconds(10)
        Do
            SyncLock Lines
                If Lines.Count >= Count OrElse DateTime.Now > Deadline Then Return New List(Of String)(Lines)
            End SyncLock
            Thread.Sleep(50)
        Loop
    End Function

    ''' <summary>The stored message that a line of Received names.</summary>
    Public Shared Function Message(ByVal Line As String) As String
        Return File.ReadAllText(Line.Substring(Line.IndexOf("; file: ") + 8))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Server.HasExited Then Server.Kill()
        Server.WaitForExit()
    End Sub

End Class
