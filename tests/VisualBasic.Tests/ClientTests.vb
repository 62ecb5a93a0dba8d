Imports System.ComponentModel
Imports Dormevo.Controls
Imports WebServiceClientTest

''' <summary>
''' The Visual Basic client's forms against the running web service, each test on an account of its
''' own, named in the connection.xml that the client reads beside its executable.
''' </summary>
Public Class ClientTests
    Implements IDisposable

    ''' <summary>
    ''' Matches the fallback address in LoadConfiguration, but because the written file has a
    ''' non-empty url, LoadConfiguration keeps the file's account id instead of replacing it with
    ''' the default one.
    ''' </summary>
    Public Const Address As String = "http://localhost:9096/MeldaLix/EnterpriseServices.asmx"
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test works on a fresh
    ''' account of its own.
    ''' </summary>
    Private ReadOnly Account As String = Guid.NewGuid().ToString()
    ''' <summary>
    ''' Built the same way as AppPath() &amp; CONFIGFILENAME in MainForm, from the executable's
    ''' parent directory, so every MainForm created here reads this file.
    ''' </summary>
    Private ReadOnly ConfigFile As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "connection.xml")
    ''' <summary>
    ''' Matches the snapping in ResetDateRange: on a Thursday (DayOfWeek 4) it goes back four days.
    ''' After load, Schedule1.MinDate should equal this value.
    ''' </summary>
    Private ReadOnly Sunday As Date = Today.AddDays(-Today.DayOfWeek)
    ''' <summary>
    ''' A left double click at x 60, y 25. The save test expects it to land on Sunday at 8:00, the
    ''' hour that MainForm_Load scrolls the schedule to.
    ''' </summary>
    Private ReadOnly FirstHour As New MouseEventArgs(MouseButtons.Left, 2, 60, 25, 0)

    Public Sub New()
        ' Written before any form exists, because MainForm_Load calls LoadConfiguration to read
        ' it.
        IO.File.WriteAllText(ConfigFile, "<?xml version=""1.0""?><configuration><url>" & Address & "</url><accountid>" & Account & "</accountid></configuration>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A closing MainForm rewrites this file through SaveConfiguration, so this delete also
        ' removes anything a test's form wrote.
        IO.File.Delete(ConfigFile)
    End Sub

    ''' <summary>The appointments the service holds for a week of this test's account.</summary>
    Private Function Saved(ByVal weekStart As Date) As DataTable
        ' A separate controller, not the form's, so the rows come from the service rather than
        ' from the form's unsaved data.
        Dim controller As New WebServiceController With {.WebServiceURL = Address, .AccountId = Account}
        ' The same Sunday-to-Saturday span that ResetDateRange loads.
        controller.FillAppointments(weekStart, weekStart.AddDays(6))
        Return controller.DataSource.Tables("APPOINTMENT")
    End Function

    <Fact> Public Sub StartShowsTheCurrentWeekOfTheConfiguredAccount()
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               ' The configured account is used, not the all-zero default.
                               Assert.Equal(Account, form.ScheduleController1.AccountId)
                               Assert.Equal(Sunday, form.Schedule1.MinDate)
                               Assert.Equal(Sunday.AddDays(6), form.Schedule1.MaxDate)
                               ' The DataUpdated handler binds the controller's data set to the
                               ' schedule, so both hold the same object.
                               Assert.Same(form.ScheduleController1.DataSource, form.Schedule1.DataSource)
                           End Using
                           ' No message box appeared, so neither an error path nor the save prompt
                           ' ran.
                           Assert.Empty(runner.Messages)
                       End Sub)
    End Sub

    <Fact> Public Sub AnAddedAppointmentIsSavedByFileSaveAndADeletedOneByChoosingAnotherDate()
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               ' Adding an appointment raises DataSourceUpdated, which sets
                               ' Changed and appends "  (modified)" to the title.
                               FormRunner.Raise(form.Schedule1, "OnMouseDoubleClick", FirstHour)
                               Assert.EndsWith("(modified)", form.Text)
                               ' SaveSchedule sends the edit, reloads the week and clears Changed,
                               ' which removes the suffix.
                               form.menuFileSave.PerformClick()
                               Assert.DoesNotContain("(modified)", form.Text)
                               Assert.Equal(Sunday.AddHours(8), Saved(Sunday).Rows(0)("start_date"))

                               ' Selects the appointment at the same point, so Delete removes it
                               ' locally; the service still has it until the next save.
                               FormRunner.Raise(form.Schedule1, "OnMouseDown", FirstHour)
                               FormRunner.Raise(form.Schedule1, "OnKeyDown", New KeyEventArgs(Keys.Delete))
                               Assert.EndsWith("(modified)", form.Text)
                               ' Setting the range does not raise DateSelected, so the next line
                               ' raises it explicitly.
                               form.MonthCalendar1.SetSelectionRange(Today.AddDays(7), Today.AddDays(7))
                               ' ResetDateRange snaps to the next Sunday and calls SaveSchedule,
                               ' which sends the pending delete before the new week is filled.
                               FormRunner.Raise(form.MonthCalendar1, "OnDateSelected", New DateRangeEventArgs(Today.AddDays(7), Today.AddDays(7)))
                               Assert.Equal(Sunday.AddDays(7), form.Schedule1.MinDate)
                               ' The old week is empty even though File > Save was never clicked
                               ' after the delete.
                               Assert.Empty(Saved(Sunday).Rows)
                           End Using
                           Assert.Empty(runner.Messages)
                       End Sub)
    End Sub

    <Fact> Public Sub ClosingAsksToSaveKeepsTheFormOnCancelAndWritesTheConnection()
        Dim other As String = Guid.NewGuid().ToString()
        FormRunner.Run(Sub(runner)
                           Dim form As New MainForm
                           form.Show()
                           FormRunner.Raise(form.Schedule1, "OnMouseDoubleClick", FirstHour)
                           ' The reply to the next message box. On Cancel, MainForm_Closing keeps
                           ' the form open and skips SaveConfiguration.
                           runner.Answer = DialogResult.Cancel
                           form.Close()
                           Assert.False(form.IsDisposed)
                           runner.Answer = DialogResult.Yes
                           ' On Yes, MainForm_Closing saves first and then lets the form close,
                           ' and a closed modeless form is disposed.
                           form.Close()
                           Assert.True(form.IsDisposed)
                           ' Changed stays True after Cancel, so the prompt appears on both
                           ' closes.
                           Assert.Equal({"Do you wish to save this schedule?", "Do you wish to save this schedule?"}, runner.Messages)
                           Assert.Single(Saved(Sunday).Rows)

                           form = New MainForm
                           form.Show()
                           ' Changing the controller directly does not set Changed, so closing
                           ' shows no prompt and SaveConfiguration writes this id.
                           form.ScheduleController1.AccountId = other
                           form.Close()
                           form = New MainForm
                           form.Show()
                           ' The next form reads the id written at close rather than the one the
                           ' constructor wrote.
                           Assert.Equal(other, form.ScheduleController1.AccountId)
                           form.Dispose()
                       End Sub)
    End Sub

    <Fact> Public Sub ViewsShowTheDayWorkWeekWeekAndMonthOfTheSelectedDate()
        ' A Wednesday. The expected ranges below are Monday 6 to Friday 10, Sunday 5 to Saturday
        ' 11, and the 1st to the 31st.
        Dim wednesday As New Date(2025, 1, 8)
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               For Each view As Object() In {New Object() {form.menuViewDay, wednesday, wednesday},
                                                              New Object() {form.menuViewWorkWeek, New Date(2025, 1, 6), New Date(2025, 1, 10)},
                                                              New Object() {form.menuViewWeek, New Date(2025, 1, 5), New Date(2025, 1, 11)},
                                                              New Object() {form.menuViewMonth, New Date(2025, 1, 1), New Date(2025, 1, 31)}}
                                   ' RefreshView rewrites the calendar selection to the range it
                                   ' computed, so the selection is reset before each view;
                                   ' otherwise each view would start from the previous one's
                                   ' start.
                                   form.MonthCalendar1.SetSelectionRange(wednesday, wednesday)
                                   CType(view(0), MenuItem).PerformClick()
                                   Assert.True(CType(view(0), MenuItem).Checked)
                                   Assert.Equal(view(1), form.Schedule1.MinDate)
                                   Assert.Equal(view(2), form.Schedule1.MaxDate)
                               Next
                               ' RefreshView unchecks every view item first, so only Month stays
                               ' checked.
                               Assert.Equal(Schedule.ViewModeConstants.MonthView, form.Schedule1.ViewMode)
                               Assert.False(form.menuViewWeek.Checked)
                               Assert.Equal(New Date(2025, 1, 1), form.MonthCalendar1.SelectionStart)
                               Assert.Equal(New Date(2025, 1, 31), form.MonthCalendar1.SelectionEnd)
                               form.MonthCalendar1.SetSelectionRange(New Date(2025, 1, 5), New Date(2025, 1, 11))
                               ' Day view reads only SelectionStart, so a range of the 5th to the
                               ' 11th gives a single day, the 5th.
                               form.menuViewDay.PerformClick()
                               Assert.Equal(New Date(2025, 1, 5), form.Schedule1.MaxDate)
                           End Using
                       End Sub)
    End Sub

    <Fact> Public Sub AccountsDialogListsAddsRemovesAndRefusesTheLastAccountAndAUsedName()
        ' Format "N" has no hyphens, so the name is "client" plus eight hex digits and needs no
        ' escaping in the Select filter below.
        Dim name As String = "client" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim accounts As New WebServiceController With {.WebServiceURL = Address, .AccountId = Account}
        FormRunner.Run(Sub(runner)
                           Using dialog As New AccountForm With {.URL = Address, .AccountId = Account}
                               dialog.Show()
                               dialog.RefreshForm()
                               Assert.Contains(dialog.lvwAccount.Items.Cast(Of ListViewItem)(), Function(i) i.Text = "admin")
                               dialog.txtName.Text = "ADMIN"
                               ' The test expects "ADMIN" to be refused as a duplicate of "admin",
                               ' so the uniqueness check ignores case.
                               FormRunner.Raise(dialog.txtName, "OnValidating", New CancelEventArgs())
                               dialog.txtName.Text = name
                               dialog.txtPassword.Text = "pw"
                               dialog.cmdAdd.PerformClick()
                               dialog.cmdOK.PerformClick()
                           End Using
                           Assert.Equal({"The name must be unique!"}, runner.Messages)
                           ' Exactly one matching row on the service shows that the add was sent
                           ' when OK was clicked.
                           Assert.Single(accounts.GetAccounts("", "admin", "password").Tables("account").Select("name = '" & name & "'"))

                           Using dialog As New AccountForm With {.URL = Address, .AccountId = Account}
                               dialog.Show()
                               dialog.RefreshForm()
                               dialog.lvwAccount.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = name).Selected = True
                               dialog.cmdRemove.PerformClick()
                               dialog.cmdOK.PerformClick()
                           End Using
                           Assert.Empty(accounts.GetAccounts("", "admin", "password").Tables("account").Select("name = '" & name & "'"))

                           Using dialog As New AccountForm With {.URL = Address, .AccountId = Account}
                               dialog.Show()
                               dialog.RefreshForm()
                               ' The list view is cut down to one item locally, so Remove meets
                               ' the last-account rule whatever the service holds.
                               While dialog.lvwAccount.Items.Count > 1
                                   dialog.lvwAccount.Items.RemoveAt(1)
                               End While
                               dialog.cmdRemove.PerformClick()
                               Assert.Equal(1, dialog.lvwAccount.Items.Count)
                           End Using
                           Assert.Equal("You cannot remove the last account.", runner.Messages.Last())
                       End Sub)
    End Sub

    <Fact> Public Sub ConnectionDialogSaysABadUrlIsInvalidAndReopens()
        ' Assert.Empty below requires all three entries to be used, so one bad URL leads to three
        ' setup dialogs.
        Dim urls As New Queue(Of String)({"not a url", Address, Address})
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               ' Handles each SetupForm the runner shows: it types the next URL
                               ' and accepts.
                               runner.OnDialog = Sub(dialog)
                                                     Dim setup As SetupForm = CType(dialog, SetupForm)
                                                     setup.txtURL.Text = urls.Dequeue()
                                                     setup.cmdOK.PerformClick()
                                                 End Sub
                               form.menuFileSetup.PerformClick()
                               Assert.Equal(Address, form.ScheduleController1.WebServiceURL)
                               ' Only the URL box is changed; RefreshForm filled the account box
                               ' from the controller, so the account stays the same.
                               Assert.Equal(Account, form.ScheduleController1.AccountId)
                           End Using
                           Assert.Empty(urls)
                           Assert.Equal("The URL is not valid!", runner.Messages(0))
                       End Sub)
    End Sub

    <Fact> Public Sub AboutShowsTheCopyright()
        FormRunner.Run(Sub(runner)
                           Using form As New MainForm
                               form.Show()
                               ' The handler is also wired to MonthCalendar1.Click; only the
                               ' message text is collected, not the caption.
                               form.menuHelpAbout.PerformClick()
                           End Using
                           Assert.Equal({"Copyright (c) 2005 Dormevo Software"}, runner.Messages)
                       End Sub)
    End Sub
End Class
