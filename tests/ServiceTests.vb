' Job L10: GetStatusOfWindowsService, StartWindowsService and StopWindowsService through the
' Service Control Manager stand-in (stubs/ServiceController.vb), whose services are files.
Public Class ServiceTests

    ''' <summary>Sets up a service of a new name in the stand-in's folder, with the status.</summary>
    Private Shared Function NewService(ByVal Status As String) As String
        Dim Name As String = "TestService" & Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(ServiceProcess.ServiceController.ServicesFolder)
        File.WriteAllText(Path.Combine(ServiceProcess.ServiceController.ServicesFolder, Name), Status)
        Return Name
    End Function

    <Fact>
    Public Sub L10_StartAndStopAService()
        Dim Name As String = NewService("Stopped")
        Assert.Equal("Stopped", GlobalLibraryDLL.GetStatusOfWindowsService(Name))
        Assert.True(GlobalLibraryDLL.StartWindowsService(Name))
        Assert.Equal("Running", GlobalLibraryDLL.GetStatusOfWindowsService(Name))
        Assert.True(GlobalLibraryDLL.StopWindowsService(Name))
        Assert.Equal("Stopped", GlobalLibraryDLL.GetStatusOfWindowsService(Name))
    End Sub

    <Fact>
    Public Sub L10_UnknownRunningOrMissingServiceGivesEmptyOrFalse()
        Assert.Equal("", GlobalLibraryDLL.GetStatusOfWindowsService("NoSuchService" & Guid.NewGuid().ToString("N")))
        Assert.False(GlobalLibraryDLL.StartWindowsService("NoSuchService" & Guid.NewGuid().ToString("N")))
        Assert.False(GlobalLibraryDLL.StopWindowsService("NoSuchService" & Guid.NewGuid().ToString("N")))
        Assert.False(GlobalLibraryDLL.StartWindowsService(NewService("Running")))
        Assert.False(GlobalLibraryDLL.StopWindowsService(NewService("Stopped")))
        Assert.Equal("", GlobalLibraryDLL.GetStatusOfWindowsService(Nothing))
        Assert.False(GlobalLibraryDLL.StartWindowsService(""))
        Assert.False(GlobalLibraryDLL.StopWindowsService(Nothing))
    End Sub

    <Fact>
    Public Sub L10_ServiceThatNeverFinishesStartingOrStoppingGivesFalse()
        ' The stand-in leaves a service marked Hangs pending; both functions give up after their 30-second wait.
        Dim Starting As Task(Of Boolean) = Task.Run(Function() GlobalLibraryDLL.StartWindowsService(NewService("Stopped" & vbLf & "Hangs")))
        Dim Stopping As Task(Of Boolean) = Task.Run(Function() GlobalLibraryDLL.StopWindowsService(NewService("Running" & vbLf & "Hangs")))
        Assert.True(Task.WaitAll({Starting, Stopping}, TimeSpan.FromSeconds(90)))
        Assert.False(Starting.Result)
        Assert.False(Stopping.Result)
    End Sub

End Class
