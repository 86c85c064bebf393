Imports System.Net
Imports System.Threading

' Job L8: web requests through GlobalLibraryDLL against a small HTTP server on 127.0.0.1 that the
' test starts: /page.html is there, every other path answers 404.
Public Class WebTests
    Implements IDisposable

    ''' <summary>
    ''' Body served for /page.html. The download tests compare saved files against it.
    ''' </summary>
    Private Const Page As String = "<html><body>Hello from the test server.</body></html>"
    Private ReadOnly Listener As New HttpListener()
    Private ReadOnly BaseURL As String

    Public Sub New()
        ' Next(1000) gives 0 to 999, so the port lies from 18000 to 18999.
        Dim Port As Integer = 18000 + New Random().Next(1000)
        BaseURL = "http://127.0.0.1:" & Port & "/"
        ' HttpListener requires each prefix to end with '/', which BaseURL does.
        Listener.Prefixes.Add(BaseURL)
        Listener.Start()
        ' The background thread serves one request at a time until the listener stops.
        Dim Server As New Thread(Sub()
                                     While Listener.IsListening
                                         Dim Context As HttpListenerContext
                                         Try
                                             ' GetContext blocks until a request arrives. An
                                             ' HttpListenerException, as when the listener is
                                             ' stopped, ends the loop.
                                             Context = Listener.GetContext()
                                         Catch ex As HttpListenerException
                                             Exit While
                                         End Try
                                         Dim Body As Byte() = Text.Encoding.UTF8.GetBytes(Page)
                                         ' Any path other than /page.html gets a 404 with a short
                                         ' body.
                                         If Context.Request.Url.AbsolutePath <> "/page.html" Then
                                             Context.Response.StatusCode = 404
                                             Body = Text.Encoding.UTF8.GetBytes("Not found")
                                         End If
                                         Context.Response.OutputStream.Write(Body, 0, Body.Length)
                                         ' Closing the response sends it to the client.
                                         Context.Response.Close()
                                     End While
                                 End Sub)
        ' A background thread does not keep the test process alive after the tests finish.
        Server.IsBackground = True
        Server.Start()
    End Sub

    ''' <summary>
    ''' xUnit builds and disposes one instance per test, so each test gets its own listener and
    ''' closes it here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Close()
    End Sub

    <Fact>
    Public Sub L8_StatusPageDownloadAndAddress()
        Assert.Equal(200, GlobalLibraryDLL.GetHTTPWebResponseStatusCodeForHTTPWebRequestURL(BaseURL & "page.html"))
        Assert.Equal(Page, GlobalLibraryDLL.GetRemoteFile_A_InStringFormatUsingUsername_B_AndPassword_C(BaseURL & "page.html", "", ""))

        ' A fresh current folder per test keeps the C:\Downloads used here apart from other tests
        ' wherever that path resolves relative to the current folder.
        Environment.CurrentDirectory = NewWorkingFolder()
        Directory.CreateDirectory("C:\Downloads")
        ' Supplying a username and password does not stop the download from the server, which
        ' ignores them.
        Assert.True(GlobalLibraryDLL.DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E(BaseURL & "page.html", "C:\Downloads", "page.html", "user", "secret"))
        Assert.Equal(Page, File.ReadAllText("C:\Downloads\page.html"))

        ' The resolver may return either the IPv4 or the IPv6 loopback address.
        Assert.Contains(GlobalLibraryDLL.GetIPAddressFromHostname("localhost"), {"127.0.0.1", "::1"})
    End Sub

    <Fact>
    Public Sub L8_MissingPagesBadURLsAndExistingFiles()
        ' An error status makes GetResponse throw; the function reads the code from the exception's response.
        Assert.Equal(404, GlobalLibraryDLL.GetHTTPWebResponseStatusCodeForHTTPWebRequestURL(BaseURL & "missing.html"))
        ' A non-HTTP scheme gives 0.
        Assert.Equal(0, GlobalLibraryDLL.GetHTTPWebResponseStatusCodeForHTTPWebRequestURL("ftp://127.0.0.1/page.html"))
        Assert.Equal("", GlobalLibraryDLL.GetRemoteFile_A_InStringFormatUsingUsername_B_AndPassword_C(BaseURL & "missing.html", "", ""))
        ' A string that is not a URL gives an empty string.
        Assert.Equal("", GlobalLibraryDLL.GetRemoteFile_A_InStringFormatUsingUsername_B_AndPassword_C("not a url", "", ""))

        Environment.CurrentDirectory = NewWorkingFolder()
        Directory.CreateDirectory("C:\Downloads")
        File.WriteAllText("C:\Downloads\page.html", "kept")
        ' An existing file is not overwritten: the call returns False and the old content stays.
        Assert.False(GlobalLibraryDLL.DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E(BaseURL & "page.html", "C:\Downloads", "page.html", "", ""))
        Assert.Equal("kept", File.ReadAllText("C:\Downloads\page.html"))
        ' A 404 gives False and leaves no file behind.
        Assert.False(GlobalLibraryDLL.DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E(BaseURL & "missing.html", "C:\Downloads", "missing.html", "", ""))
        Assert.False(File.Exists("C:\Downloads\missing.html"))
        ' A target folder that does not exist gives False.
        Assert.False(GlobalLibraryDLL.DownloadRemoteFile_A_AndSaveInNativeFormatToFullServerFilePath_B_WithFilename_C_UsingUsername_D_AndPassword_E(BaseURL & "page.html", "C:\Missing", "page.html", "", ""))

        ' An invalid host name or Nothing gives an empty string.
        Assert.Equal("", GlobalLibraryDLL.GetIPAddressFromHostname("bad host"))
        Assert.Equal("", GlobalLibraryDLL.GetIPAddressFromHostname(Nothing))
    End Sub

End Class
