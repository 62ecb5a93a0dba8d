Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Schedule1 = New Dormevo.Controls.Schedule
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar
        Me.ScheduleController1 = New Dormevo.Controls.WebServiceController
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.menuFile = New System.Windows.Forms.MenuItem
        Me.menuAccount = New System.Windows.Forms.MenuItem
        Me.menuFileSetup = New System.Windows.Forms.MenuItem
        Me.menuFileSave = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.menuFileExit = New System.Windows.Forms.MenuItem
        Me.menuView = New System.Windows.Forms.MenuItem
        Me.menuViewDay = New System.Windows.Forms.MenuItem
        Me.menuViewWorkWeek = New System.Windows.Forms.MenuItem
        Me.menuViewWeek = New System.Windows.Forms.MenuItem
        Me.menuViewMonth = New System.Windows.Forms.MenuItem
        Me.menuHelp = New System.Windows.Forms.MenuItem
        Me.menuHelpAbout = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'Schedule1
        '
        Me.Schedule1.AllowDrop = True
        Me.Schedule1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Schedule1.Appearance.FontSize = 10.0!
        Me.Schedule1.Appearance.ForeColor = System.Drawing.Color.DarkGray
        Me.Schedule1.ColumnHeader.Appearance.Alignment = System.Drawing.StringAlignment.Center
        Me.Schedule1.ColumnHeader.Appearance.BackColor = System.Drawing.SystemColors.Control
        Me.Schedule1.ColumnHeader.Appearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.Schedule1.ColumnHeader.Appearance.FontSize = 10.0!
        Me.Schedule1.ColumnHeader.Appearance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Schedule1.ColumnHeader.Size = 100
        Me.Schedule1.DefaultAppointmentAppearance.FontSize = 10.0!
        Me.Schedule1.DefaultAppointmentAppearance.ShadowSize = 0
        Me.Schedule1.DefaultAppointmentHeaderAppearance.FontSize = 10.0!
        Me.Schedule1.EndTime = New Date(1, 1, 2, 0, 0, 0, 0)
        Me.Schedule1.ErrorHanding = Dormevo.Controls.Schedule.ErrorHandlingConstants.AcceptInBounds
        Me.Schedule1.EventHeader.AllowExpand = False
        Me.Schedule1.EventHeader.Appearance.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.Schedule1.EventHeader.Appearance.FontSize = 10.0!
        Me.Schedule1.EventHeader.ExpandAppearance.BackColor = System.Drawing.Color.LightYellow
        Me.Schedule1.EventHeader.ExpandAppearance.FontSize = 10.0!
        Me.Schedule1.Location = New System.Drawing.Point(0, 0)
        Me.Schedule1.MaxDate = New Date(2004, 1, 10, 0, 0, 0, 0)
        Me.Schedule1.MinDate = New Date(2004, 1, 1, 0, 0, 0, 0)
        Me.Schedule1.Name = "Schedule1"
        Me.Schedule1.RowHeader.Appearance.BackColor = System.Drawing.SystemColors.Control
        Me.Schedule1.RowHeader.Appearance.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.Schedule1.RowHeader.Appearance.FontSize = 10.0!
        Me.Schedule1.RowHeader.Appearance.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Schedule1.RowHeader.Size = 30
        Me.Schedule1.SelectedAppointmentAppearance.BorderWidth = 3
        Me.Schedule1.SelectedAppointmentAppearance.FontSize = 10.0!
        Me.Schedule1.SelectedAppointmentAppearance.ShadowSize = 0
        Me.Schedule1.SelectedAppointmentHeaderAppearance.BorderWidth = 3
        Me.Schedule1.SelectedAppointmentHeaderAppearance.FontSize = 10.0!
        Me.Schedule1.Selector.Appearance.BackColor = System.Drawing.SystemColors.Highlight
        Me.Schedule1.Selector.Appearance.FontSize = 10.0!
        Me.Schedule1.Size = New System.Drawing.Size(528, 394)
        Me.Schedule1.StartTime = New Date(CType(0, Long))
        Me.Schedule1.TabIndex = 0
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MonthCalendar1.CalendarDimensions = New System.Drawing.Size(1, 2)
        Me.MonthCalendar1.Location = New System.Drawing.Point(528, 0)
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.TabIndex = 1
        '
        'ScheduleController1
        '
        Me.ScheduleController1.AccountId = "00000000-0000-0000-0000-000000000000"
        Me.ScheduleController1.WebServiceURL = "http://localhost/MeldaLix/EnterpriseServices.asmx"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuView, Me.menuHelp})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuAccount, Me.menuFileSetup, Me.menuFileSave, Me.MenuItem5, Me.menuFileExit})
        Me.menuFile.Text = "&File"
        '
        'menuAccount
        '
        Me.menuAccount.Index = 0
        Me.menuAccount.Text = "&Accounts"
        '
        'menuFileSetup
        '
        Me.menuFileSetup.Index = 1
        Me.menuFileSetup.Text = "&Connection"
        '
        'menuFileSave
        '
        Me.menuFileSave.Index = 2
        Me.menuFileSave.Text = "&Save"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 3
        Me.MenuItem5.Text = "-"
        '
        'menuFileExit
        '
        Me.menuFileExit.Index = 4
        Me.menuFileExit.Text = "E&xit"
        '
        'menuView
        '
        Me.menuView.Index = 1
        Me.menuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewDay, Me.menuViewWorkWeek, Me.menuViewWeek, Me.menuViewMonth})
        Me.menuView.Text = "&View"
        '
        'menuViewDay
        '
        Me.menuViewDay.Index = 0
        Me.menuViewDay.Text = "&Day"
        '
        'menuViewWorkWeek
        '
        Me.menuViewWorkWeek.Index = 1
        Me.menuViewWorkWeek.Text = "Work W&eek"
        '
        'menuViewWeek
        '
        Me.menuViewWeek.Index = 2
        Me.menuViewWeek.Text = "&Week"
        '
        'menuViewMonth
        '
        Me.menuViewMonth.Index = 3
        Me.menuViewMonth.Text = "&Month"
        '
        'menuHelp
        '
        Me.menuHelp.Index = 2
        Me.menuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuHelpAbout})
        Me.menuHelp.Text = "&Help"
        '
        'menuHelpAbout
        '
        Me.menuHelpAbout.Index = 0
        Me.menuHelpAbout.Text = "&About"
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(720, 393)
        Me.Controls.Add(Me.MonthCalendar1)
        Me.Controls.Add(Me.Schedule1)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(560, 368)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dormevo Schedule.NET"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Schedule1 As Dormevo.Controls.Schedule
    Friend WithEvents ScheduleController1 As Dormevo.Controls.WebServiceController
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents menuFile As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileSetup As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileSave As System.Windows.Forms.MenuItem
    Friend WithEvents menuFileExit As System.Windows.Forms.MenuItem
    Friend WithEvents menuView As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewDay As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewWeek As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewWorkWeek As System.Windows.Forms.MenuItem
    Friend WithEvents menuViewMonth As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar
    Friend WithEvents menuHelpAbout As System.Windows.Forms.MenuItem
    Friend WithEvents menuAccount As System.Windows.Forms.MenuItem

End Class
