Imports System.Configuration.Install
Imports InstallerAction
Imports Microsoft.Win32

''' <summary>
''' The custom action in-process, as installutil runs it: against the SQL Server stand-in, with the
''' cscript.exe stand-in on PATH and the IIS root in the registry (the test command sets both).
''' </summary>
Public Class DBCustomActionTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temporary site folder with a fresh GUID suffix, so runs
    ''' never share files; Dispose deletes the whole folder recursively.
    ''' </summary>
    Private ReadOnly Site As String = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The name takes the first 8 hex characters of a new GUID, for example "site_1a2b3c4d", so the
    ''' install does not collide with a leftover database and hit the "already exists" refusal.
    ''' </summary>
    Private ReadOnly Database As String = "site_" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        ' bin must exist before the action runs, because assemblypath points into it and the
        ' install is expected to write connection.xml there.
        Directory.CreateDirectory(Path.Combine(Site, "bin"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Site, True)
    End Sub

    ''' <summary>
    ''' Builds an action with a new InstallContext whose parameters mirror what installutil would
    ''' pass; the tests expect install.config in Site and connection.xml in Site\bin, both located
    ''' from assemblypath.
    ''' </summary>
    Private Function Action(ByVal database As String, ByVal siteName As String, ByVal port As String) As DBCustomAction
        Dim custom As New DBCustomAction
        custom.Context = New InstallContext()
        custom.Context.Parameters("dbname") = database
        custom.Context.Parameters("sitename") = siteName
        custom.Context.Parameters("siteport") = port
        custom.Context.Parameters("login") = "sa"
        custom.Context.Parameters("password") = ""
        custom.Context.Parameters("assemblypath") = Path.Combine(Site, "bin", "InstallerAction.dll")
        Return custom
    End Function

    Private Shared Function Websites() As String
        ' OpenSubKey returns Nothing when the IIS setup key is absent, so this call then throws
        ' rather than returning an empty list.
        Dim root As String = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\INetStp").GetValue("PathWWWRoot"))
        ' websites.txt sits in the parent of the web root; GetDirectoryName drops the last
        ' segment, so "C:\inetpub\wwwroot" gives "C:\inetpub".
        Return IO.File.ReadAllText(Path.Combine(Path.GetDirectoryName(root), "websites.txt"))
    End Function

    <Fact> Public Sub InstallCreatesDatabaseWebsiteAndFilesThatUninstallReadsBackAndRemoves()
        ' Connected to master, so DatabaseExists can check for the new database both after install
        ' and after uninstall.
        Dim exists As New DatabaseAction(New SqlConnection(DatabaseActionTests.Master))
        FormRunner.Run(Sub(runner)
                           ' Yes lets the uninstall's confirmation box go ahead with removal; the
                           ' runner keeps its text for the final assertion.
                           runner.Answer = DialogResult.Yes
                           Action(Database, "Site " & Database, "9097").Install(New Hashtable)
                           Assert.True(exists.DatabaseExists(Database))
                           ' Each entry is tab-separated name, port and site folder, for example
                           ' "Site site_1a2b3c4d", a tab, "9097", a tab, then the Site path.
                           Assert.Contains("Site " & Database & vbTab & "9097" & vbTab & Site, Websites())
                           Assert.Contains("<url>http://localhost:9097/EnterpriseServices.asmx</url>", IO.File.ReadAllText(Path.Combine(Site, "bin", "connection.xml")))
                           Dim config As String() = IO.File.ReadAllLines(Path.Combine(Site, "install.config"))
                           Assert.Equal(4, config.Length)
                           ' The first of the four lines must not contain the database name.
                           Assert.DoesNotContain(Database, config(0))

                           ' All parameters are blank here, so everything uninstall removes must
                           ' come from install.config written during install.
                           Action("", "", "").Uninstall(Nothing)
                           Assert.False(exists.DatabaseExists(Database))
                           Assert.False(IO.File.Exists(Path.Combine(Site, "install.config")))
                           Assert.False(IO.File.Exists(Path.Combine(Site, "bin", "connection.xml")))
                           Assert.Contains("Do you wish to remove the database '" & Database & "' and the website 'Site " & Database & "'?", runner.Messages)
                       End Sub)
    End Sub

    <Fact> Public Sub InstallRefusesBlankParametersAndAnExistingDatabase()
        FormRunner.Run(Sub(runner)
                           ' Each call leaves exactly one parameter blank, so each refusal message
                           ' is reached in turn: database, site name, then port.
                           Assert.Equal("The database name cannot be blank! Operation aborted!", Assert.Throws(Of ApplicationException)(Sub() Action("", "Site", "80").Install(New Hashtable)).Message)
                           Assert.Equal("The website name cannot be blank! Operation aborted!", Assert.Throws(Of ApplicationException)(Sub() Action(Database, "", "80").Install(New Hashtable)).Message)
                           Assert.Equal("The website port cannot be blank! Operation aborted!", Assert.Throws(Of ApplicationException)(Sub() Action(Database, "Site", "").Install(New Hashtable)).Message)
                           ' SQL Server always has a master database, so this reaches the
                           ' existing-database refusal without any setup.
                           Assert.Equal("The database already exists. Operation aborted!", Assert.Throws(Of ApplicationException)(Sub() Action("master", "Site", "80").Install(New Hashtable)).Message)
                       End Sub)
    End Sub

    <Fact> Public Sub UninstallWithoutInstallConfigRemovesTheConnectionFileAndAsksNothing()
        ' connection.xml is present but install.config is not, so uninstall has no saved names to
        ' confirm and must delete the file without showing a box.
        IO.File.WriteAllText(Path.Combine(Site, "bin", "connection.xml"), "<configuration/>")
        FormRunner.Run(Sub(runner)
                           Action("", "", "").Uninstall(Nothing)
                           Assert.False(IO.File.Exists(Path.Combine(Site, "bin", "connection.xml")))
                           Assert.Empty(runner.Messages)
                       End Sub)
    End Sub
End Class
