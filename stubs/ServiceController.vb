' Stand-in for the Windows Service Control Manager, which Mono does not have on Linux (its
' System.ServiceProcess.ServiceController throws NotImplementedException there). The namespace
' ServiceProcess at the project's root is what ServiceProcess.ServiceController in
' GlobalLibraryDLL.WindowsServicesAndSCORM12Manifest.vb binds to; src/App.vbproj compiles this file
' only where the OS is not Windows.
'
' Each service is a file in one folder, ~/.local/share/ServiceControlManager, named after the service
' and holding its status name ("Stopped", "Running", ...). Writing such a file sets up a service; the
' state lasts between calls and runs. A second line "Hangs" makes a service that never finishes
' starting or stopping: Start leaves it StartPending and Stop leaves it StopPending.
Imports System.IO
Imports System.Threading

Namespace ServiceProcess

    ''' <summary>The real enum's names and values.</summary>
    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Implements IDisposable

        Public Shared ReadOnly Property ServicesFolder As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ServiceControlManager")
            End Get
        End Property

        Private ReadOnly ServiceFile As String
        Private ReadOnly ServiceName As String

        Public Sub New(ByVal Name As String)
            ServiceName = Name
            ServiceFile = Path.Combine(ServicesFolder, Name)
        End Sub

        ''' <summary>The service's status; an unknown service throws InvalidOperationException.</summary>
        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Not File.Exists(ServiceFile) Then Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '.'.")
                Return CType([Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllLines(ServiceFile)(0).Trim()), ServiceControllerStatus)
            End Get
        End Property

        Public Sub Start()
            If Status <> ServiceControllerStatus.Stopped Then Throw New InvalidOperationException("Cannot start service " & ServiceName & ": it is not stopped.")
            SetStatus(ServiceControllerStatus.Running, ServiceControllerStatus.StartPending)
        End Sub

        Public Sub [Stop]()
            If Status <> ServiceControllerStatus.Running Then Throw New InvalidOperationException("Cannot stop service " & ServiceName & ": it is not running.")
            SetStatus(ServiceControllerStatus.Stopped, ServiceControllerStatus.StopPending)
        End Sub

        ''' <summary>Writes the new status, or the pending one for a service that hangs, keeping the file's other lines.</summary>
        Private Sub SetStatus(ByVal NewStatus As ServiceControllerStatus, ByVal PendingStatus As ServiceControllerStatus)
            Dim Lines As String() = File.ReadAllLines(ServiceFile)
            Lines(0) = If(Lines.Length > 1 AndAlso Lines(1).Trim() = "Hangs", PendingStatus, NewStatus).ToString()
            File.WriteAllLines(ServiceFile, Lines)
        End Sub

        ''' <summary>Waits until the service has the status; past the timeout it throws, as the real one does.</summary>
        Public Sub WaitForStatus(ByVal DesiredStatus As ServiceControllerStatus, ByVal Timeout As TimeSpan)
            Dim Deadline As DateTime = DateTime.UtcNow + Timeout
            While Status <> DesiredStatus
                If DateTime.UtcNow >= Deadline Then Throw New Global.System.ServiceProcess.TimeoutException("Time out has expired and the operation has not been completed.")
                Thread.Sleep(250)
            End While
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
