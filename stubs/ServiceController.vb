' Stand-in for the Windows Service Control Manager, which Mono does not have on Linux (its
' System.ServiceProcess.ServiceController throws NotImplementedException there). The namespace
' ServiceProcess at the project's root is what GlobalLibraryDLL.4.vb's ServiceProcess.ServiceController
' binds to; src/App.vbproj compiles this file only where the OS is not Windows.
'
' Each service is a file in one folder, ~/.local/share/ServiceControlManager, named after the service
' and holding its status name ("Stopped", "Running", ...). Writing such a file sets up a service; the
' state lasts between calls and runs.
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
                Return CType([Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllText(ServiceFile).Trim()), ServiceControllerStatus)
            End Get
        End Property

        Public Sub Start()
            If Status <> ServiceControllerStatus.Stopped Then Throw New InvalidOperationException("Cannot start service " & ServiceName & ": it is not stopped.")
            File.WriteAllText(ServiceFile, ServiceControllerStatus.Running.ToString())
        End Sub

        Public Sub [Stop]()
            If Status <> ServiceControllerStatus.Running Then Throw New InvalidOperationException("Cannot stop service " & ServiceName & ": it is not running.")
            File.WriteAllText(ServiceFile, ServiceControllerStatus.Stopped.ToString())
        End Sub

        ''' <summary>Waits, with no time limit, until the service has the status.</summary>
        Public Sub WaitForStatus(ByVal DesiredStatus As ServiceControllerStatus)
            While Status <> DesiredStatus
                Thread.Sleep(250)
            End While
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
