' Job L12: the current user, and Active Directory's groups read from Debian's slapd, which stands in
' for Active Directory (stubs/ldap). The fixture loads and starts slapd on 127.0.0.1:389 and ends it.
Public NotInheritable Class SlapdFixture
    Implements IDisposable

    Private Const DataFolder As String = "/tmp/commandlinesmtp-slapd"

    Public Sub New()
        ' Deleting the old folder means each run's slapadd loads into an empty data folder.
        If Directory.Exists(DataFolder) Then Directory.Delete(DataFolder, True)
        Directory.CreateDirectory(Path.Combine(DataFolder, "data"))
        Dim Configuration As String = Path.Combine(StubsFolder, "ldap", "slapd.conf")
        ' slapadd loads groups.ldif offline, so it has to run before slapd starts.
        RunCommand("slapadd", "-f """ & Configuration & """ -l """ & Path.Combine(StubsFolder, "ldap", "groups.ldif") & """")
        ' slapd forks into the background, so RunCommand returns while the server keeps running.
        ' Dispose therefore stops it through its process id.
        RunCommand("slapd", "-f """ & Configuration & """ -h ldap://127.0.0.1:389/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This relies on slapd having written its process id to slapd.pid in DataFolder.
        Process.GetProcessById(Integer.Parse(File.ReadAllText(Path.Combine(DataFolder, "slapd.pid")).Trim())).Kill()
    End Sub

End Class

Public Class DirectoryTests
    Implements IClassFixture(Of SlapdFixture)

    Private Shared Function Groups(ByVal Domain As String, ByVal Username As String, ByVal Password As String) As ArrayList
        Return GlobalLibraryDLL.GetAllActiveDirectoryGroupsForDomainName_A_UsingFullyQualifiedUsername_B_WithPassword_C(Domain, Username, Password)
    End Function

    <Fact>
    Public Sub L12_ListsTheGroupNamesSortedEachOnce()
        ' The expected names are sorted, each appearing once.
        Assert.Equal({"Accounts", "Mail Users", "Sales"}, Groups("localhost", "cn=admin,dc=localhost", "secret").ToArray())
    End Sub

    <Fact>
    Public Sub L12_MissingOrBadInputGivesNothingAndAWrongPasswordThrows()
        ' A missing domain, username or password, or a username with a space after the comma,
        ' gives Nothing. Only a wrong password throws.
        Assert.Null(Groups(Nothing, "cn=admin,dc=localhost", "secret"))
        Assert.Null(Groups("localhost", "", "secret"))
        Assert.Null(Groups("localhost", "cn=admin, dc=localhost", "secret"))
        Assert.Null(Groups("localhost", "cn=admin,dc=localhost", Nothing))
        Assert.ThrowsAny(Of Exception)(Function() Groups("localhost", "cn=admin,dc=localhost", "wrong"))
    End Sub

    <Fact>
    Public Sub L12_CurrentUserIsDomainBackslashUser()
        ' The name is the domain and the user, joined by a backslash.
        Assert.Equal(Environment.UserDomainName & "\" & Environment.UserName, GlobalLibraryDLL.GetCurrentUserFullyQualifiedUsername())
    End Sub

End Class
