Imports License.NET

Public Class LicenseNETTests
    Implements IDisposable

    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "licensenet-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Three files carry the Schedule component's name (nested, lower case, and with a prefix),
        ' one belongs to the ListView component, and a bare Schedule.lic must not match.
        For Each file As String In {"a\b\Dormevo.Controls.Schedule.lic", "a\c\d\dormevo.controls.schedule.lic", "old.Dormevo.Controls.Schedule.lic",
                                    "a\Dormevo.Controls.ListView.lic", "a\b\Schedule.lic"}
            ' Paths are listed with backslashes and converted, so the layout builds with either
            ' separator.
            Dim target As String = Path.Combine(Root, file.Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            IO.File.WriteAllText(target, "demo")
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Root, True)
    End Sub

    ''' <summary>
    ''' Returns a file's current content: the new key after an update, "demo" otherwise.
    ''' </summary>
    Private Function Key(ByVal file As String) As String
        Return IO.File.ReadAllText(Path.Combine(Root, file.Replace("\"c, Path.DirectorySeparatorChar)))
    End Function

    ''' <summary>
    ''' Drives one update through the form with a one-item drive list holding Root; withDrive False
    ''' clears the selection to reach the no-drive refusal.
    ''' </summary>
    Private Sub Update(ByVal runner As FormRunner, ByVal license As String, Optional ByVal component As Integer = 0, Optional ByVal withDrive As Boolean = True)
        Using form As New MainForm
            form.Show()
            form.lstDrive.DataSource = New String() {Root}
            form.lstDrive.SelectedIndex = If(withDrive, 0, -1)
            form.cboSoftware.SelectedIndex = component
            form.txtLicense.Text = license
            form.cmdOK.PerformClick()
            ' OK must be enabled again after the run, whether it updated files or refused.
            Assert.True(form.cmdOK.Enabled)
        End Using
    End Sub

    <Fact> Public Sub UpdateRewritesEveryMatchingFileBelowTheDrive()
        FormRunner.Run(Sub(runner)
                           ' The key is padded and the files are expected to hold it trimmed;
                           ' three files match because a name counts when it holds the full
                           ' component file name, ignoring case.
                           Update(runner, " NEW-KEY ")
                           Assert.Equal({"There were 3 license file(s) updated."}, runner.Messages)
                       End Sub)
        Assert.Equal("NEW-KEY", Key("a\b\Dormevo.Controls.Schedule.lic"))
        Assert.Equal("NEW-KEY", Key("a\c\d\dormevo.controls.schedule.lic"))
        Assert.Equal("NEW-KEY", Key("old.Dormevo.Controls.Schedule.lic"))
        Assert.Equal("demo", Key("a\Dormevo.Controls.ListView.lic"))
        Assert.Equal("demo", Key("a\b\Schedule.lic"))
    End Sub

    <Fact> Public Sub SecondComponentUpdatesItsOwnLicenseFiles()
        FormRunner.Run(Sub(runner)
                           ' Index 1 selects the ListView component, which has exactly one file
                           ' under Root.
                           Update(runner, "LIST-KEY", 1)
                           Assert.Equal({"There were 1 license file(s) updated."}, runner.Messages)
                       End Sub)
        Assert.Equal("LIST-KEY", Key("a\Dormevo.Controls.ListView.lic"))
        Assert.Equal("demo", Key("a\b\Dormevo.Controls.Schedule.lic"))
    End Sub

    <Fact> Public Sub MissingKeyOrDriveIsRefused()
        FormRunner.Run(Sub(runner)
                           ' A blank key is refused first, then a valid key with no drive
                           ' selected; neither touches any file.
                           Update(runner, "  ")
                           Update(runner, "KEY", withDrive:=False)
                           Assert.Equal({"There was no license specified!", "There were no drives specified!"}, runner.Messages)
                       End Sub)
        Assert.Equal("demo", Key("a\b\Dormevo.Controls.Schedule.lic"))
    End Sub

    <Fact> Public Sub CancelDuringTheSearchStopsIt()
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               form.lstDrive.DataSource = New String() {Root}
                               form.lstDrive.SelectedIndex = 0
                               form.txtLicense.Text = "KEY"
                               ' A 1 ms WinForms timer clicks Cancel from the message loop, so it
                               ' only fires if the search pumps messages; the caption check shows
                               ' the button has become Cancel during the search.
                               Dim clicker As New Timer With {.Interval = 1}
                               AddHandler clicker.Tick, Sub()
                                                            clicker.Stop()
                                                            Assert.Equal("&Cancel", form.cmdCancel.Text)
                                                            form.cmdCancel.PerformClick()
                                                        End Sub
                               clicker.Start()
                               ' The sleep lets the interval pass, so the tick is already due when
                               ' the search starts pumping messages.
                               Threading.Thread.Sleep(50)
                               form.cmdOK.PerformClick()
                               ' After cancelling, the form stays open and exactly one "Operation
                               ' cancelled." message is shown.
                               Assert.True(form.Visible)
                           End Using
                           Assert.Single(runner.Messages)
                           Assert.StartsWith("Operation cancelled.", runner.Messages(0))
                       End Sub)
        Dim updated As Integer = 0
        For Each file As String In {"a\b\Dormevo.Controls.Schedule.lic", "a\c\d\dormevo.controls.schedule.lic", "old.Dormevo.Controls.Schedule.lic"}
            If Key(file) = "KEY" Then updated += 1
        Next
        ' When the cancel lands depends on timing, so from zero to two of the three matching files
        ' may hold the new key, but never all three.
        Assert.InRange(updated, 0, 2)
    End Sub
End Class
