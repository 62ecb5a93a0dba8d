' A Windows form that shows appointments from a schedule controller backed by a web service and
' sends edits back to it. At startup it styles the schedule, reads the service URL and account id
' from an XML file next to the executable, then selects the current week and loads it. Each load
' goes through SaveSchedule, which sends pending edits first and then refills the calendar's
' selected range. The controller's DataUpdated event rebinds the schedule, and the schedule's
' DataSourceUpdated event marks the form as modified. On closing, the form offers to save unsaved
' edits and, unless the user cancels, writes the URL and account id back to the file.
Imports Dormevo
Imports Dormevo.Controls
Imports Dormevo.Objects
Imports Dormevo.Controls.Exceptions
Imports System.Xml
Imports System.Web.Services.Protocols

Public Class MainForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Const CONFIGFILENAME As String = "connection.xml"
    ''' <summary>
    ''' Re-entrancy guard for SaveSchedule. It is true only while UpdateData and FillAppointments
    ''' run, so nested calls made during a load return at once.
    ''' </summary>
    Private IsLoading As Boolean = False

    Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ScheduleController1.AccountId = ""
            ' Date(0) is tick zero, which is midnight. With DayLength 24 the view covers a whole
            ' day, and ShowTime scrolls to 08:00 (8 hours of ticks).
            Schedule1.StartTime = New Date(0)
            Schedule1.DayLength = 24
            Schedule1.Visibility.ShowTime(New Date(TimeSpan.TicksPerHour * 8))
            Schedule1.ColumnHeader.AutoFit = True
            Schedule1.HeaderDateFormat = "MMM dd"

            ' Two shaded bands: one starting at midnight and one starting at 17:00 (TicksPerHour *
            ' 17). They are built the same way; only the start time and the length argument
            ' differ.
            Dim s As ScheduleArea = Schedule1.ColoredAreaCollection.Add("", Color.LightGreen, New DateTime(0), 480)
            s.Appearance.BorderWidth = 0
            s = Schedule1.ColoredAreaCollection.Add("", Color.LightGreen, New DateTime(TimeSpan.TicksPerHour * 17), 420)
            s.Appearance.BorderWidth = 0

            Schedule1.Appearance.BackColor = Color.White
            Schedule1.Appearance.BackColor2 = Color.FromArgb(192, 255, 255)
            Schedule1.Appearance.BackGradientStyle = GradientStyleConstants.Diagonal

            Try
                ' Must run before ResetDateRange, because the first data load below uses the
                ' WebServiceURL and AccountId set here.
                LoadConfiguration()
            Catch ex As UrlInvalidException
                MsgBox("The URL is not valid!", MsgBoxStyle.Information, "Error!")
                SetupURL()
            End Try

            ' 31 days allows the whole month of the Month view to be selected. ResetDateRange
            ' snaps a chosen date to Sunday–Saturday and loads it.
            MonthCalendar1.MaxSelectionCount = 31
            MonthCalendar1.SelectionStart = Now()
            ResetDateRange()
        Catch ex As Exception
            SetErr(ex)
        End Try
    End Sub

    Private Sub ScheduleController1_DataUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScheduleController1.DataUpdated
        Try
            ' Rebinds each time the controller reports new data, whether it came from
            ' FillAppointments here or from a reload done elsewhere.
            Schedule1.DataSource = ScheduleController1.DataSource
            Schedule1.Bind()
        Catch ex As Exception
            SetErr(ex)
        End Try
    End Sub

    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        Try
            ResetDateRange()
        Catch ex As Exception
            SetErr(ex)
        End Try
    End Sub

    Private Sub Schedule1_DataSourceUpdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Schedule1.DataSourceUpdated
        ' Any edit in the schedule sets the modified flag. SaveSchedule clears it again only after
        ' a successful update and refill.
        Changed = True
    End Sub

    Private Sub MainForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
            If Changed Then
                Select Case MessageBox.Show("Do you wish to save this schedule?", "Save?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                    Case DialogResult.Yes
                        SaveSchedule()
                    Case DialogResult.No
                        '  shutdown without saving
                    Case DialogResult.Cancel
                        e.Cancel = True
                End Select
            End If
            ' Runs after the Yes/No answers and when nothing changed. It is skipped only when the
            ' user cancels the close.
            If Not e.Cancel Then SaveConfiguration()
        Catch ex As Exception
            SetErr(ex)
        End Try

    End Sub

#Region " Custom "
    Private Sub SetAppointmentAppearance(ByVal appointment As Appointment)
        ' Called for every appointment added to the schedule, so new appointments get the rounded,
        ' half-transparent style. The header copies the body's colours and gradient.
        appointment.Appearance.IsRound = True
        appointment.Appearance.BackColor = Color.White
        appointment.Appearance.BackColor2 = Color.LightBlue
        appointment.Appearance.BackGradientStyle = GradientStyleConstants.Vertical
        appointment.Appearance.Transparency = 50
        appointment.Header.Appearance.BackColor = appointment.Appearance.BackColor
        appointment.Header.Appearance.BackColor2 = appointment.Appearance.BackColor2
        appointment.Header.Appearance.BackGradientStyle = appointment.Appearance.BackGradientStyle
        appointment.Header.HeaderType = AppointmentHeader.HeaderTypeConstants.Left
        appointment.Header.Appearance.FontBold = True

    End Sub

    Private Sub ResetDateRange()
        Dim startDate As DateTime = MonthCalendar1.SelectionStart
        Dim endDate As DateTime

        Cursor.Current = Cursors.WaitCursor
        Try

            ' DayOfWeek runs from 0 (Sunday) to 6 (Saturday). For a Wednesday (3), subtracting 3
            ' gives the Sunday, and adding 6 to that gives the Saturday.
            startDate = startDate.AddDays(-startDate.DayOfWeek)
            endDate = startDate.AddDays(6)
            MonthCalendar1.SelectionStart = startDate
            MonthCalendar1.SelectionEnd = endDate

            Schedule1.SetMinMaxDate(startDate, endDate)

            ' Loading is done through SaveSchedule, so any pending edits are sent to the service
            ' before the new week is fetched.
            SaveSchedule()

        Catch ex As Exception
            Throw ex
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub SaveSchedule()
        If IsLoading Then Exit Sub

        Cursor.Current = Cursors.WaitCursor
        Try
            IsLoading = True
            ' Order matters: local changes are sent before the range is refilled, so the refill
            ' does not replace unsent edits. Changed is cleared only when both calls succeed.
            ScheduleController1.UpdateData()
            ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd)
            Changed = False
        Catch ex As UrlInvalidException
            MsgBox("The URL is not valid!", MsgBoxStyle.Information, "Error!")
            SetupURL()
        Catch ex As DormevoLicenseException
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Error!")
        Catch ex As DBConcurrencyViolation
            MsgBox("There was a concurrency violation!", MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly, "Error!")
            ' After a concurrency violation the range is fetched again, so the view shows the
            ' service's current data. Changed is left as it was.
            ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd)
        Catch ex As SoapException
            MessageBox.Show(ex.ToString, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            Throw ex
        Finally
            ' Cleared in Finally, so an exception does not leave every later save blocked.
            IsLoading = False
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub RefreshView()
        ' All four view items are unchecked first, so exactly one ends up checked by the matching
        ' Case below.
        menuViewDay.Checked = False
        menuViewWorkWeek.Checked = False
        menuViewWeek.Checked = False
        menuViewMonth.Checked = False

        Dim startDate As DateTime
        Dim endDate As DateTime
        Try

            Select Case Viewmode
                Case ViewmodeConstants.Day
                    startDate = MonthCalendar1.SelectionStart
                    endDate = MonthCalendar1.SelectionStart
                    Schedule1.ViewMode = Schedule.ViewModeConstants.DayView
                    Schedule1.HeaderDateFormat = "dddd MMM dd, yyyy"
                    RefreshDate(startDate, endDate)
                    menuViewDay.Checked = True
                Case ViewmodeConstants.WorkWeek
                    startDate = WeekStart(MonthCalendar1.SelectionStart, False)
                    endDate = WeekEnd(MonthCalendar1.SelectionStart, False)
                    Schedule1.ViewMode = Schedule.ViewModeConstants.DayView
                    Schedule1.HeaderDateFormat = "MMM dd"
                    RefreshDate(startDate, endDate)
                    menuViewWorkWeek.Checked = True
                Case ViewmodeConstants.Week
                    startDate = WeekStart(MonthCalendar1.SelectionStart, True)
                    endDate = WeekEnd(MonthCalendar1.SelectionStart, True)
                    Schedule1.ViewMode = Schedule.ViewModeConstants.DayView
                    Schedule1.HeaderDateFormat = "MM/dd"
                    RefreshDate(startDate, endDate)
                    menuViewWeek.Checked = True
                ' Month view keeps whatever HeaderDateFormat the previous mode set, because this
                ' branch does not assign one.
                Case ViewmodeConstants.Month
                    startDate = MonthStart(MonthCalendar1.SelectionStart)
                    endDate = MonthEnd(MonthCalendar1.SelectionStart)
                    Schedule1.ViewMode = Schedule.ViewModeConstants.MonthView
                    RefreshDate(startDate, endDate)
                    menuViewMonth.Checked = True
            End Select
            ' Writes the computed range back to the calendar, so the next SaveSchedule or
            ' FillAppointments call fetches the same dates the schedule shows.
            MonthCalendar1.SelectionStart = startDate
            MonthCalendar1.SelectionEnd = endDate

        Catch ex As Exception
            SetErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only narrows the range the schedule displays. It fetches no data, unlike ResetDateRange,
    ''' which also calls SaveSchedule.
    ''' </summary>
    Private Sub RefreshDate(ByVal startDate As DateTime, ByVal endDate As DateTime)
        Schedule1.SetMinMaxDate(startDate, endDate)
    End Sub

    Private Sub SetupAccounts()
        Cursor = Cursors.WaitCursor
        Try
            Dim f As New AccountForm
            f.URL = ScheduleController1.WebServiceURL
            f.AccountId = ScheduleController1.AccountId
            f.RefreshForm()
            f.ShowDialog()
            ' A reload happens only when the account form reports that it needs one, which avoids
            ' an extra round trip to the service.
            If f.NeedReload Then
                ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd)
            End If
        Catch ex As SoapException
            MessageBox.Show(ex.ToString, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            SetErr(ex)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub SetupURL()
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim f As New SetupForm
            f.URL = ScheduleController1.WebServiceURL
            f.AccountId = ScheduleController1.AccountId
            f.RefreshForm()
            If f.ShowDialog = DialogResult.OK Then
                Try
                    ' Pending edits are sent to the current service before the URL and account
                    ' change, so they are not sent to the new one.
                    SaveSchedule()
                    ScheduleController1.WebServiceURL = f.URL
                    ScheduleController1.AccountId = f.AccountId
                    ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd)
                Catch ex As SoapException
                    MessageBox.Show(ex.ToString, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Catch ex As UrlInvalidException
                    MsgBox("The URL is not valid!", MsgBoxStyle.Information, "Error!")
                    ' An invalid URL reopens the dialog recursively, and this repeats until the
                    ' user enters a valid URL or cancels.
                    SetupURL()
                End Try
            End If
        Catch ex As Exception
            SetErr(ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub LoadConfiguration()
        Try
            Dim config As String = AppPath() & CONFIGFILENAME
            Dim url As String = ""
            Dim accountid As String = ""
            Dim doc As XmlDocument
            If System.IO.File.Exists(config) Then
                doc = New XmlDocument
                ' With no resolver, loading the file does not fetch any external DTDs or entities
                ' it refers to.
                doc.XmlResolver = Nothing
                doc.Load(config)
                url = GetNodeValue(doc, "//configuration/url")
                accountid = GetNodeValue(doc, "//configuration/accountid")
            End If
            ' An empty URL, from a missing file or a missing url node, replaces both values with
            ' the built-in defaults, even if an accountid node was present.
            If url = "" Then
                url = "http://localhost:9096/MeldaLix/EnterpriseServices.asmx"
                accountid = "00000000-0000-0000-0000-000000000000"
            End If
            ScheduleController1.WebServiceURL = url
            ScheduleController1.AccountId = accountid
        Catch ex As Exception
            SetErr(ex)
        End Try
    End Sub

    Private Sub SaveConfiguration()
        Try
            Dim config As String = AppPath() & CONFIGFILENAME
            ' The file is rebuilt from scratch each time. Its structure, a configuration root with
            ' url and accountid children, matches the XPath expressions LoadConfiguration reads.
            If System.IO.File.Exists(config) Then System.IO.File.Delete(config)
            Dim strDoc As String
            Dim xmlNode As XmlNode
            Dim doc As New XmlDocument
            strDoc = "<?xml version=""1.0"" ?><configuration/>"
            doc.LoadXml(strDoc)
            xmlNode = doc.CreateNode(XmlNodeType.Element, "url", "")
            xmlNode.InnerText = ScheduleController1.WebServiceURL
            doc.DocumentElement.AppendChild(xmlNode)
            xmlNode = doc.CreateNode(XmlNodeType.Element, "accountid", "")
            xmlNode.InnerText = ScheduleController1.AccountId
            doc.DocumentElement.AppendChild(xmlNode)
            doc.Save(config)
        Catch ex As Exception
            SetErr(ex)
        End Try
    End Sub

    Private Function GetNodeValue(ByVal node As XmlNode, ByVal key As String) As String
        Dim xmlNode As XmlNode = node.SelectSingleNode(key)
        ' A missing node comes back as an empty string, which LoadConfiguration treats as "not
        ' configured".
        If xmlNode Is Nothing Then Return ""
        Return xmlNode.InnerText
    End Function

    Private Function AppPath() As String
        Try
            Dim path As String = Application.ExecutablePath
            path = New System.IO.DirectoryInfo(path).Parent.FullName
            ' The trailing backslash lets callers append a file name directly, for example folder
            ' plus "connection.xml".
            If Not path.EndsWith("\") Then path = path & "\"
            Return path
        Catch ex As Exception
            EventLog.WriteEntry(System.Reflection.Assembly.GetExecutingAssembly.FullName, ex.ToString)
        End Try
        ' Reached only after a logged failure. In VB, concatenating Nothing with CONFIGFILENAME
        ' gives just the bare file name.
        Return Nothing
    End Function

    Private Sub Schedule1_AfterAppointmentAdd(ByVal sender As Object, ByVal e As Dormevo.Objects.EventArgs.AfterBaseObjectEventArgs) Handles Schedule1.AfterAppointmentAdd
        SetAppointmentAppearance(e.BaseObject)
    End Sub
#End Region

#Region " Properties "
    Private m_Changed As Boolean = False
    Private Property Changed() As Boolean
        Get
            Return m_Changed
        End Get
        Set(ByVal Value As Boolean)
            m_Changed = Value
            ' The title reads the property after m_Changed has been updated, so it always reflects
            ' the new value.
            Me.Text = "Dormevo Schedule.NET" & IIf(Changed, "  (modified)", "")
        End Set
    End Property

    Public Enum ViewmodeConstants
        Day
        WorkWeek
        Week
        Month
    End Enum
    Private m_Viewmode As ViewmodeConstants
    Private Property Viewmode() As ViewmodeConstants
        Get
            Return m_Viewmode
        End Get
        Set(ByVal Value As ViewmodeConstants)
            m_Viewmode = Value
            ' Every assignment, even the same mode again, recomputes the range and updates the
            ' menu checks.
            RefreshView()
        End Set
    End Property
#End Region

#Region " Helper "
    Private Function WeekStart(ByVal dateValue As DateTime, ByVal fullWeek As Boolean) As DateTime
        ' fullWeek False shifts the range to Monday through Friday. For a Thursday (4): start = -4
        ' days, giving Sunday, then +1 gives Monday; end = -4 + 6 = +2, giving Saturday, then -1
        ' gives Friday.
        Dim d As DateTime = dateValue.AddDays(-dateValue.DayOfWeek)
        If Not fullWeek Then
            d = d.AddDays(1)
        End If
        Return d
    End Function

    Private Function WeekEnd(ByVal dateValue As DateTime, ByVal fullWeek As Boolean) As DateTime
        Dim d As DateTime = dateValue.AddDays(-dateValue.DayOfWeek + 6)
        If Not fullWeek Then
            d = d.AddDays(-1)
        End If
        Return d
    End Function

    Private Function MonthStart(ByVal dateValue As DateTime) As DateTime
        ' Day 17 gives AddDays(-16), which is day 1 of the same month. The time of day is kept.
        Return dateValue.AddDays(-dateValue.Day + 1)
    End Function

    Private Function MonthEnd(ByVal dateValue As DateTime) As DateTime
        ' DaysInMonth handles month lengths and leap years, so February 2 of a leap year maps to
        ' February 29. The result is at midnight.
        Return New DateTime(dateValue.Year, dateValue.Month, DateTime.DaysInMonth(dateValue.Year, dateValue.Month))
    End Function

#End Region

#Region " Menus "
    Private Sub menuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileExit.Click
        Close()
    End Sub

    Private Sub menuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileSave.Click
        SaveSchedule()
    End Sub

    Private Sub menuAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAccount.Click
        SetupAccounts()
    End Sub

    Private Sub menuFileSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFileSetup.Click
        SetupURL()
    End Sub

    Private Sub menuViewDay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewDay.Click
        Viewmode = ViewmodeConstants.Day
    End Sub

    Private Sub menuViewMonth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewMonth.Click
        Viewmode = ViewmodeConstants.Month
    End Sub

    Private Sub menuViewWeek_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewWeek.Click
        Viewmode = ViewmodeConstants.Week
    End Sub

    Private Sub menuViewWorkWeek_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewWorkWeek.Click
        Viewmode = ViewmodeConstants.WorkWeek
    End Sub

    Private Sub menuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpAbout.Click, MonthCalendar1.Click
        MessageBox.Show("Copyright (c) 2005 Dormevo Software", "About Dormevo Schedule.NET", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

#End Region

End Class
