Imports Dormevo.Tools
Imports Microsoft.Win32

''' <summary>
''' Points the install folder (HKLM\SOFTWARE\Dormevo\WebServices\Install) at a folder of the test's
''' own while it runs.
''' </summary>
Public Class DormevoToolsTests
    Implements IDisposable

    ''' <summary>
    ''' The form reads its install folder from this key; the tests redirect it so config.bin is
    ''' written into Folder.
    ''' </summary>
    Private Const InstallKey As String = "SOFTWARE\Dormevo\WebServices\Install"
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dormevotools-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Holds the DestinationPath value from before the test, or Nothing if there was none, so
    ''' Dispose can restore it.
    ''' </summary>
    Private ReadOnly Previous As Object

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' CreateSubKey opens the key, creating it first if it is absent; writing under HKLM needs
        ' rights the test process must hold.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(InstallKey)
            Previous = key.GetValue("DestinationPath")
            key.SetValue("DestinationPath", Folder)
            ' Flush writes the value to the registry before any form reads it.
            key.Flush()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(InstallKey)
            ' With no earlier value, the test's value is deleted rather than left pointing at a
            ' folder that is about to be removed.
            If Previous Is Nothing Then key.DeleteValue("DestinationPath") Else key.SetValue("DestinationPath", Previous)
        End Using
        Directory.Delete(Folder, True)
    End Sub

    Private ReadOnly Property ConfigFile() As String
        Get
            Return Path.Combine(Folder, "config.bin")
        End Get
    End Property

    ''' <summary>
    ''' Selects the first database option and fills server, name and login; password and verify are
    ''' separate arguments so a test can pass a mismatched pair.
    ''' </summary>
    Private Shared Sub Fill(ByVal form As MainForm, ByVal server As String, ByVal password As String, ByVal verify As String)
        form.optDb1.Checked = True
        form.txtDbServer.Text = server
        form.txtDbName.Text = "Dormevo"
        form.txtDbLogin.Text = "sa"
        form.txtDbPWD.Text = password
        form.txtDbVerify.Text = verify
    End Sub

    <Fact> Public Sub OkWritesTheEncryptedConfigurationThatTheNextStartLoads()
        FormRunner.Run(Sub(runner)
                           Dim form As New MainForm
                           form.Show()
                           Assert.False(form.pnlMachine.Visible)
                           ' The server is padded with spaces, and the reload below expects
                           ' "dbhost", so it is trimmed on save.
                           Fill(form, " dbhost ", "secret", "secret")
                           form.lvwMachine.Items.Add("client1")
                           form.cmdOK.PerformClick()
                           ' A valid OK saves and closes the form, which disposes it.
                           Assert.True(form.IsDisposed)
                           Assert.Empty(runner.Messages)
                       End Sub)
        ' The server name must not appear in the raw file, so the settings are not written as
        ' readable text.
        Assert.DoesNotContain("dbhost", IO.File.ReadAllText(ConfigFile))
        ' Only config.bin may be written; no config.xml may appear next to it.
        Assert.False(IO.File.Exists(Path.Combine(Folder, "config.xml")))
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               Assert.Equal("dbhost", form.txtDbServer.Text)
                               Assert.Equal("secret", form.txtDbVerify.Text)
                               Assert.True(form.optDb1.Checked)
                               Assert.Equal("client1", form.lvwMachine.Items(0).Text)
                               ' Choosing the second option must disable the server field and
                               ' enable the connection-string field, and that choice must survive
                               ' another save and reload.
                               form.optDb2.Checked = True
                               Assert.False(form.txtDbServer.Enabled)
                               Assert.True(form.txtDbConnectionString.Enabled)
                               form.txtDbConnectionString.Text = "data source=other;initial catalog=Dormevo"
                               form.cmdOK.PerformClick()
                           End Using
                           Using form As New MainForm
                               form.Show()
                               Assert.True(form.optDb2.Checked)
                               Assert.Equal("data source=other;initial catalog=Dormevo", form.txtDbConnectionString.Text)
                           End Using
                       End Sub)
    End Sub

    <Fact> Public Sub OkRefusesEmptyFieldsAndAnUnverifiedPassword()
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               ' A whitespace-only server counts as empty; a refused OK leaves the
                               ' form open, so the same form takes both clicks and the two
                               ' messages are recorded in order.
                               Fill(form, "  ", "secret", "secret")
                               form.cmdOK.PerformClick()
                               Fill(form, "dbhost", "secret", "other")
                               form.cmdOK.PerformClick()
                               Assert.False(form.IsDisposed)
                           End Using
                           Assert.Equal({"Neither the Server, Database name, or User name can be empty!", "The password is not verified!"}, runner.Messages)
                       End Sub)
        ' Neither refused attempt may have written the file.
        Assert.False(IO.File.Exists(ConfigFile))
    End Sub

    <Fact> Public Sub ClientLicencesBeyondTheTwoUnlicensedOnesAreNotSaved()
        FormRunner.Run(Sub(runner)
                           Dim form As New MainForm
                           form.Show()
                           Fill(form, "dbhost", "", "")
                           ' Three clients against two available licences; the reload shows none
                           ' used and 2 available, so the list is dropped entirely rather than cut
                           ' to two.
                           form.lvwMachine.Items.AddRange({New ListViewItem("a"), New ListViewItem("b"), New ListViewItem("c")})
                           form.cmdOK.PerformClick()
                           form = New MainForm
                           form.Show()
                           Assert.Equal(0, form.lvwMachine.Items.Count)
                           Assert.Equal("Client Licenses     Used (0)     Available (2)", form.lblMachineLicense.Text)
                           form.Dispose()
                       End Sub)
    End Sub

    <Fact> Public Sub KeyPromptShowsTheProcessorIdAndAForeignKeyFileLeavesTheServerUnlicensed()
        Dim processorId As String = Dormevo.Utility.Management.ManagementInfo.GetProcesserID()
        ' The key file is named after this machine's processor id but holds unreadable content;
        ' the form must still open, show the id and report the server unlicensed.
        IO.File.WriteAllText(Path.Combine(Folder, processorId & ".key"), "not a key")
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               Assert.Equal(processorId, form.txtKeyPrompt.Text)
                               Assert.Equal("This is an UNLICENSED server.", form.lblLicense.Text)
                               Assert.True(form.cmdApplyKey.Visible)
                               Assert.False(form.pnlMachine.Visible)
                           End Using
                       End Sub)
    End Sub

    <Fact> Public Sub CommandLineFillsTheFormSavesAndCloses()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DormevoTools.exe")
        ' Runs the built tool as its own process with name:value arguments; "dbpwd:p:w" checks
        ' that only the first colon separates, giving the password "p:w".
        Dim start As New ProcessStartInfo("mono", """" & exe & """ dbserver:cmdhost dbname:CmdDb dbuser:cmduser dbpwd:p:w webserver:websrv") With {.UseShellExecute = False}
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using tool As Process = Process.Start(start)
            ' Waits at most 60 seconds; the tool must save and exit on its own, with no UI input.
            Assert.True(tool.WaitForExit(60000))
        End Using
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               Assert.Equal("cmdhost", form.txtDbServer.Text)
                               Assert.Equal("CmdDb", form.txtDbName.Text)
                               Assert.Equal("cmduser", form.txtDbLogin.Text)
                               Assert.Equal("p:w", form.txtDbPWD.Text)
                               ' The webserver argument becomes the first client machine entry.
                               Assert.Equal("websrv", form.lvwMachine.Items(0).Text)
                           End Using
                       End Sub)
    End Sub
End Class
