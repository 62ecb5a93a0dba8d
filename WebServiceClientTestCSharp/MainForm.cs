/*
 * Hosts a desktop schedule viewer whose appointments come from a web service: a schedule control
 * shows data that a web-service controller loads, and a month calendar picks the dates shown. On
 * load the form styles the schedule, reads the service URL and account id from an XML file beside
 * the executable, snaps the calendar to the current week and calls SaveSchedule. SaveSchedule
 * pushes pending edits and then refetches appointments for the selected range. When the controller
 * reports new data, the schedule is rebound. Edits in the schedule set the Changed flag, which
 * drives the caption and the save prompt on closing, and closing writes the connection settings
 * back to the same XML file.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Web.Services.Protocols;
using Dormevo.Objects;
using Dormevo.Controls;
using Dormevo.Controls.Exceptions;
using WebServiceClientTest;

namespace WebServiceClientTestCSharp
{
	/// <summary>
	/// Summary description for MainForm.
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
        /// <summary>
        /// Name of the settings file; AppPath supplies its directory, so the file sits next to the
        /// executable.
        /// </summary>
        private const string CONFIGFILENAME = "connection.xml";
        internal System.Windows.Forms.MenuItem menuFileSave;
        internal System.Windows.Forms.MenuItem menuFileSetup;
        internal System.Windows.Forms.MenuItem menuFile;
        internal System.Windows.Forms.MenuItem MenuItem5;
        internal System.Windows.Forms.MenuItem menuFileExit;
        internal System.Windows.Forms.MenuItem menuViewDay;
        internal System.Windows.Forms.MenuItem menuView;
        internal System.Windows.Forms.MenuItem menuViewWorkWeek;
        internal System.Windows.Forms.MenuItem menuViewWeek;
        internal System.Windows.Forms.MenuItem menuViewMonth;
        internal System.Windows.Forms.MonthCalendar MonthCalendar1;
		internal System.Windows.Forms.MainMenu MainMenu1;
        internal System.Windows.Forms.MenuItem menuHelp;
        internal System.Windows.Forms.MenuItem menuHelpAbout;
        internal Dormevo.Controls.Schedule Schedule1;
        /// <summary>
        /// Holds the service URL and account id that LoadConfiguration and SetupURL set and
        /// SaveConfiguration persists; its DataUpdated event feeds the schedule.
        /// </summary>
        internal Dormevo.Controls.WebServiceController ScheduleController1;
        private System.Windows.Forms.MenuItem menuFileAccount;

        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Re-entry guard for SaveSchedule: while true, further calls return at once without
        /// touching the service.
        /// </summary>
        private bool IsLoading = false;
        
        //Viewmode enumeration
        public enum ViewmodeConstants
        {
            /// <summary>
            /// Set through the Viewmode property, whose setter runs RefreshView to map each value
            /// to a date range and display mode.
            /// </summary>
            Day = 0,
            WorkWeek = 1,
            Week = 2,
            Month = 3
        }

        //Properties
        private bool m_Changed = false;
        /// <summary>
        /// Changed only through the Viewmode property so that RefreshView always follows a change.
        /// </summary>
        private ViewmodeConstants m_Viewmode = ViewmodeConstants.Day;

        public MainForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only an explicit dispose releases the designer's component container; finalizer runs
			// skip it.
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.menuFileSave = new System.Windows.Forms.MenuItem();
            this.menuFileSetup = new System.Windows.Forms.MenuItem();
            this.menuFile = new System.Windows.Forms.MenuItem();
            this.menuFileAccount = new System.Windows.Forms.MenuItem();
            this.MenuItem5 = new System.Windows.Forms.MenuItem();
            this.menuFileExit = new System.Windows.Forms.MenuItem();
            this.menuViewDay = new System.Windows.Forms.MenuItem();
            this.menuView = new System.Windows.Forms.MenuItem();
            this.menuViewWorkWeek = new System.Windows.Forms.MenuItem();
            this.menuViewWeek = new System.Windows.Forms.MenuItem();
            this.menuViewMonth = new System.Windows.Forms.MenuItem();
            this.MonthCalendar1 = new System.Windows.Forms.MonthCalendar();
            this.MainMenu1 = new System.Windows.Forms.MainMenu();
            this.menuHelp = new System.Windows.Forms.MenuItem();
            this.menuHelpAbout = new System.Windows.Forms.MenuItem();
            this.Schedule1 = new Dormevo.Controls.Schedule();
            this.ScheduleController1 = new Dormevo.Controls.WebServiceController();
            this.SuspendLayout();
            // 
            // menuFileSave
            // 
            this.menuFileSave.Index = 2;
            this.menuFileSave.Text = "&Save";
            this.menuFileSave.Click += new System.EventHandler(this.menuFileSave_Click);
            // 
            // menuFileSetup
            // 
            this.menuFileSetup.Index = 1;
            this.menuFileSetup.Text = "&Connection";
            this.menuFileSetup.Click += new System.EventHandler(this.menuFileSetup_Click);
            // 
            // menuFile
            // 
            this.menuFile.Index = 0;
            this.menuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuFileAccount,
            this.menuFileSetup,
            this.menuFileSave,
            this.MenuItem5,
            this.menuFileExit});
            this.menuFile.Text = "&File";
            // 
            // menuFileAccount
            // 
            this.menuFileAccount.Index = 0;
            this.menuFileAccount.Text = "&Accounts";
            this.menuFileAccount.Click += new System.EventHandler(this.menuFileAccount_Click);
            // 
            // MenuItem5
            // 
            this.MenuItem5.Index = 3;
            this.MenuItem5.Text = "-";
            // 
            // menuFileExit
            // 
            this.menuFileExit.Index = 4;
            this.menuFileExit.Text = "E&xit";
            this.menuFileExit.Click += new System.EventHandler(this.menuFileExit_Click);
            // 
            // menuViewDay
            // 
            this.menuViewDay.Index = 0;
            this.menuViewDay.Text = "&Day";
            this.menuViewDay.Click += new System.EventHandler(this.menuViewDay_Click);
            // 
            // menuView
            // 
            this.menuView.Index = 1;
            this.menuView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuViewDay,
            this.menuViewWorkWeek,
            this.menuViewWeek,
            this.menuViewMonth});
            this.menuView.Text = "&View";
            // 
            // menuViewWorkWeek
            // 
            this.menuViewWorkWeek.Index = 1;
            this.menuViewWorkWeek.Text = "Work W&eek";
            this.menuViewWorkWeek.Click += new System.EventHandler(this.menuViewWorkWeek_Click);
            // 
            // menuViewWeek
            // 
            this.menuViewWeek.Index = 2;
            this.menuViewWeek.Text = "&Week";
            this.menuViewWeek.Click += new System.EventHandler(this.menuViewWeek_Click);
            // 
            // menuViewMonth
            // 
            this.menuViewMonth.Index = 3;
            this.menuViewMonth.Text = "&Month";
            this.menuViewMonth.Click += new System.EventHandler(this.menuViewMonth_Click);
            // 
            // MonthCalendar1
            // 
            this.MonthCalendar1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.MonthCalendar1.CalendarDimensions = new System.Drawing.Size(1, 2);
            this.MonthCalendar1.Location = new System.Drawing.Point(530, 0);
            this.MonthCalendar1.Name = "MonthCalendar1";
            this.MonthCalendar1.TabIndex = 2;
            this.MonthCalendar1.DateSelected += new System.Windows.Forms.DateRangeEventHandler(this.MonthCalendar1_DateSelected);
            // 
            // MainMenu1
            // 
            this.MainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuFile,
            this.menuView,
            this.menuHelp});
            // 
            // menuHelp
            // 
            this.menuHelp.Index = 2;
            this.menuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuHelpAbout});
            this.menuHelp.Text = "&Help";
            // 
            // menuHelpAbout
            // 
            this.menuHelpAbout.Index = 0;
            this.menuHelpAbout.Text = "&About";
            this.menuHelpAbout.Click += new System.EventHandler(this.menuHelpAbout_Click);
            // 
            // Schedule1
            // 
            this.Schedule1.AllowDrop = true;
            this.Schedule1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.Schedule1.Appearance.FontSize = 10F;
            this.Schedule1.Appearance.ForeColor = System.Drawing.Color.DarkGray;
            this.Schedule1.ColumnHeader.Appearance.Alignment = System.Drawing.StringAlignment.Center;
            this.Schedule1.ColumnHeader.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.Schedule1.ColumnHeader.Appearance.BorderColor = System.Drawing.SystemColors.ControlDark;
            this.Schedule1.ColumnHeader.Appearance.FontSize = 10F;
            this.Schedule1.ColumnHeader.Appearance.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Schedule1.ColumnHeader.Size = 100;
            this.Schedule1.DefaultAppointmentAppearance.FontSize = 10F;
            this.Schedule1.DefaultAppointmentAppearance.ShadowSize = 0;
            this.Schedule1.DefaultAppointmentHeaderAppearance.FontSize = 10F;
            this.Schedule1.EndTime = new System.DateTime(1, 1, 2, 0, 0, 0, 0);
            this.Schedule1.ErrorHanding = Dormevo.Controls.Schedule.ErrorHandlingConstants.ErrorsAsMessages;
            this.Schedule1.EventHeader.AllowExpand = false;
            this.Schedule1.EventHeader.Appearance.BackColor = System.Drawing.SystemColors.AppWorkspace;
            this.Schedule1.EventHeader.Appearance.FontSize = 10F;
            this.Schedule1.EventHeader.ExpandAppearance.BackColor = System.Drawing.Color.LightYellow;
            this.Schedule1.EventHeader.ExpandAppearance.FontSize = 10F;
            this.Schedule1.Location = new System.Drawing.Point(0, 0);
            this.Schedule1.MaxDate = new System.DateTime(2004, 1, 10, 0, 0, 0, 0);
            this.Schedule1.MinDate = new System.DateTime(2004, 1, 1, 0, 0, 0, 0);
            this.Schedule1.Name = "Schedule1";
            this.Schedule1.RowHeader.Appearance.BackColor = System.Drawing.SystemColors.Control;
            this.Schedule1.RowHeader.Appearance.BorderColor = System.Drawing.SystemColors.ControlDark;
            this.Schedule1.RowHeader.Appearance.FontSize = 10F;
            this.Schedule1.RowHeader.Appearance.ForeColor = System.Drawing.SystemColors.ControlText;
            this.Schedule1.RowHeader.Size = 30;
            this.Schedule1.SelectedAppointmentAppearance.BorderWidth = 3;
            this.Schedule1.SelectedAppointmentAppearance.FontSize = 10F;
            this.Schedule1.SelectedAppointmentAppearance.ShadowSize = 0;
            this.Schedule1.SelectedAppointmentHeaderAppearance.BorderWidth = 3;
            this.Schedule1.SelectedAppointmentHeaderAppearance.FontSize = 10F;
            this.Schedule1.Selector.Appearance.BackColor = System.Drawing.SystemColors.Highlight;
            this.Schedule1.Selector.Appearance.FontSize = 10F;
            this.Schedule1.Size = new System.Drawing.Size(530, 392);
            this.Schedule1.StartTime = new System.DateTime(0L);
            this.Schedule1.TabIndex = 3;
            this.Schedule1.DataSourceUpdated += new Dormevo.Objects.RefreshDelegate(this.Schedule1_DataSourceUpdated);
            this.Schedule1.AfterAppointmentAdd += new Dormevo.Controls.Schedule.AfterAppointmentEventDelegate(this.Schedule1_AfterAppointmentAdd);
            // 
            // ScheduleController1
            // 
            this.ScheduleController1.AccountId = "";
            this.ScheduleController1.WebServiceURL = "http://www/";
            this.ScheduleController1.DataUpdated += new Dormevo.Controls.WebServiceController.DataUpdatedEventDelegate(this.ScheduleController1_DataUpdated);
            // 
            // MainForm
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(722, 395);
            this.Controls.Add(this.Schedule1);
            this.Controls.Add(this.MonthCalendar1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Menu = this.MainMenu1;
            this.Name = "MainForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Dormevo Schedule.NET";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.MainForm_Closing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.ResumeLayout(false);

        }
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		[STAThread]
		static void Main() 
		{
			// Runs the message loop on this form; the STA thread is needed by Windows Forms
			// controls and dialogs.
			Application.Run(new MainForm());
		}

        #region Form Events
        /// <summary>
        /// Any exception from the setup steps below is caught here and shown through SetErr, so a
        /// failure leaves the form open rather than ending the program.
        /// </summary>
        private void MainForm_Load(System.Object sender, System.EventArgs e)
        {
            try
            {

                //Setup the schedule defaults
                Schedule1.StartTime = new DateTime(2000, 1, 1, 0, 0, 0);
                Schedule1.DayLength = 24;
                Schedule1.Visibility.ShowTime(new DateTime(2000, 1, 1, 8, 0, 0));
                Schedule1.ColumnHeader.AutoFit = true;
                Schedule1.HeaderDateFormat = "MMM dd";

                //Paint the default working dates and times
                ScheduleArea area;
                // Colours two areas on a full 24-hour day: one starting at 00:00 with length 480
                // (8 × 60) and one starting at 17:00 with length 420 (7 × 60).
                area = Schedule1.ColoredAreaCollection.Add("", System.Drawing.Color.LightGreen, new DateTime(2000, 1, 1, 0, 0, 0), 1 * 60 * 8);
                area.Appearance.BorderWidth = 0;
                area = Schedule1.ColoredAreaCollection.Add("", System.Drawing.Color.LightGreen, new DateTime(2000, 1, 1, 17, 0, 0), 1 * 60 * 7);
                area.Appearance.BorderWidth = 0;
                Schedule1.Appearance.BackColor = System.Drawing.Color.White;
                Schedule1.Appearance.BackColor2 = System.Drawing.Color.FromArgb(192, 255, 255);
                Schedule1.Appearance.BackGradientStyle = GradientStyleConstants.VerticalBackwardDiagonal;

                //Load the connection information
                try
                {
                    // Must run before ResetDateRange, because the first fetch uses the URL and
                    // account id loaded here.
                    LoadConfiguration();
                }
                catch (UrlInvalidException ex)
                {
                    MessageBox.Show("The URL is not valid!", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    SetupURL();
                }

                //Setup calendar defaults
                // 31 days allows the whole month of the Month view to be selected.
                MonthCalendar1.MaxSelectionCount = 31;
                // ResetDateRange then moves this selection back to the Sunday of the current week
                // and spans seven days.
                MonthCalendar1.SelectionStart = DateTime.Now;

                //Perform initial logon
                ResetDateRange();

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Replaces the schedule's data source with the controller's latest data and rebinds, so
        /// the display reflects each fetch.
        /// </summary>
        private void ScheduleController1_DataUpdated(object sender, System.EventArgs e)
        {
            try
            {

                //Rebind the datasource
                Schedule1.DataSource = ScheduleController1.DataSource;
                Schedule1.Bind();

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Re-fetches the current week through ResetDateRange; errors are shown rather than thrown.
        /// </summary>
        private void cmdRefresh_Click(object sender, System.EventArgs e)
        {
            try
            {
                ResetDateRange();
            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Any date the user picks is snapped to its Sunday-to-Saturday week and loaded.
        /// </summary>
        private void MonthCalendar1_DateSelected(System.Object sender, System.Windows.Forms.DateRangeEventArgs e)
        {
            try
            {
                ResetDateRange();
            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Any change reported by the schedule marks the form as modified; SaveSchedule clears the
        /// flag after a successful round trip.
        /// </summary>
        private void Schedule1_DataSourceUpdated(object sender, System.EventArgs e)
        {
            Changed = true;
        }

        /// <summary>
        /// Only asks about saving when there are unsaved edits; connection settings are written
        /// whenever the close goes ahead.
        /// </summary>
        private void MainForm_Closing(object sender, CancelEventArgs e)
        {
            try
            {

                //Prompt to save changes
                if (Changed)
                {
                    DialogResult result = MessageBox.Show("Do you wish to save this schedule?", "Save?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                    switch (result)
                    {
                        // Cancel keeps the form open and also skips SaveConfiguration below; No
                        // closes without saving the schedule but still saves settings.
                        case DialogResult.Cancel:
                            e.Cancel = true;
                            break;
                        case DialogResult.Yes:
                            SaveSchedule();
                            break;
                    }
                }

                //Save the connection settings
                if (!e.Cancel) SaveConfiguration();

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Called for every appointment added to the schedule, giving each a rounded,
        /// half-transparent white-to-light-blue look.
        /// </summary>
        private void SetAppointmentAppearance(Appointment appointment)
        {

            //Setup default appointment appearance
            appointment.Appearance.IsRound = true;
            appointment.Appearance.BackColor = System.Drawing.Color.White;
            appointment.Appearance.BackColor2 = System.Drawing.Color.LightBlue;
            appointment.Appearance.BackGradientStyle = GradientStyleConstants.Vertical;
            appointment.Appearance.Transparency = 50;

            //Configure header
            appointment.Header.Appearance.BackColor = appointment.Appearance.BackColor;
            appointment.Header.Appearance.BackColor2 = appointment.Appearance.BackColor2;
            appointment.Header.Appearance.BackGradientStyle = appointment.Appearance.BackGradientStyle;
            appointment.Header.HeaderType = AppointmentHeader.HeaderTypeConstants.Text;
            appointment.Header.Appearance.FontBold = true;

        }
        #endregion

        #region Functions

        /// <summary>
        /// Turns the calendar's start date into a full week, narrows the schedule to it and reloads
        /// through SaveSchedule.
        /// </summary>
        private void ResetDateRange()
        {
            System.DateTime dateValue = MonthCalendar1.SelectionStart;
            this.Cursor = Cursors.WaitCursor;

            try
            {

                // DayOfWeek formatted with "d" gives its number with Sunday as 0, so subtracting
                // it lands on Sunday: a Wednesday (3) moves back 3 days.
                dateValue = dateValue.AddDays(- int.Parse(dateValue.DayOfWeek.ToString("d")));
                System.DateTime endDate = dateValue.AddDays(6);

                MonthCalendar1.SelectionStart = dateValue;
                MonthCalendar1.SelectionEnd = endDate;

                // Limits the schedule to the same seven days the calendar now shows, so the fetch
                // below and the display agree.
                Schedule1.SetMinMaxDate(dateValue, endDate);

                SaveSchedule();

            }
            catch (Exception ex)
            {
                // Passes failures to the caller, whose handler shows them; the finally block still
                // restores the cursor.
                throw ex;
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Sends pending schedule changes to the service, then reloads appointments for the
        /// calendar's selected range, so the view ends up in step with the server.
        /// </summary>
        private void SaveSchedule()
        {
            if (IsLoading) return;

            this.Cursor = Cursors.WaitCursor;

            try
            {

                IsLoading = true;
                // Updating before filling matters: filling first would replace the local edits
                // before they were sent.
                ScheduleController1.UpdateData();
                ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd);
                // Cleared only after both calls succeed; in the handled error cases below the
                // modified flag stays as it was.
                Changed = false;

            }
            catch (UrlInvalidException ex)
            {
                MessageBox.Show("The URL is not valid!", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // IsLoading is still true here because the finally block has not run, so the
                // SaveSchedule inside SetupURL returns immediately instead of re-entering.
                SetupURL();
            }
            catch (DormevoLicenseException ex)
            {
                MessageBox.Show(ex.ToString(), "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (DBConcurrencyViolation ex)
            {
                MessageBox.Show("There was a concurrency violation!", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // After a concurrency conflict the local data is discarded by reloading the range
                // from the service.
                ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd);
            }
            catch (System.Web.Services.Protocols.SoapException ex)
            {
                MessageBox.Show(ex.ToString(), "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                // Reset in finally so that a thrown exception does not leave later saves
                // permanently blocked.
                IsLoading = false;
                this.Cursor = Cursors.Default;
            }
        }

        //View mode
        private void RefreshView()
        {
            // All four view menu items are unchecked first, and the matching one is checked again
            // in its case below.
            menuViewDay.Checked = false;
            menuViewWorkWeek.Checked = false;
            menuViewWeek.Checked = false;
            menuViewMonth.Checked = false;
            DateTime startDate = DateTime.Now;
            DateTime endDate = DateTime.Now;

            try
            {
                switch (Viewmode)
                {
                    case ViewmodeConstants.Day:
                        startDate = MonthCalendar1.SelectionStart;
                        endDate = MonthCalendar1.SelectionStart;
                        Schedule1.ViewMode = Dormevo.Controls.Schedule.ViewModeConstants.Vertical;
                        Schedule1.HeaderDateFormat = "dddd MMM dd, yyyy";
                        RefreshDate(startDate, endDate);
                        menuViewDay.Checked = true;
                        break;
                    case ViewmodeConstants.WorkWeek:
                        // For a Wednesday the work week runs from WeekStart's Monday to WeekEnd's
                        // Friday; the Week case gives Sunday to Saturday.
                        startDate = WeekStart(MonthCalendar1.SelectionStart, false);
                        endDate = WeekEnd(MonthCalendar1.SelectionStart, false);
                        Schedule1.ViewMode = Dormevo.Controls.Schedule.ViewModeConstants.Vertical;
                        Schedule1.HeaderDateFormat = "MMM dd";
                        RefreshDate(startDate, endDate);
                        menuViewWorkWeek.Checked = true;
                        break;
                    case ViewmodeConstants.Week:
                        startDate = WeekStart(MonthCalendar1.SelectionStart, true);
                        endDate = WeekEnd(MonthCalendar1.SelectionStart, true);
                        Schedule1.ViewMode = Dormevo.Controls.Schedule.ViewModeConstants.Vertical;
                        Schedule1.HeaderDateFormat = "MM/dd";
                        RefreshDate(startDate, endDate);
                        menuViewWeek.Checked = true;
                        break;
                    // No header format is set for this mode, so the one from the previous view
                    // remains; MaxSelectionCount of 31 lets the calendar hold the longest month.
                    case ViewmodeConstants.Month:
                        startDate = MonthStart(MonthCalendar1.SelectionStart);
                        endDate = MonthEnd(MonthCalendar1.SelectionStart);
                        Schedule1.ViewMode = Dormevo.Controls.Schedule.ViewModeConstants.Month_Horizontal;
                        RefreshDate(startDate, endDate);
                        menuViewMonth.Checked = true;
                        break;
                }

                //Set the date range window
                MonthCalendar1.SelectionStart = startDate;
                MonthCalendar1.SelectionEnd = endDate;

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Changes only the schedule's displayed date window; it does not fetch data.
        /// </summary>
        private void RefreshDate(DateTime startDate, DateTime endDate)
        {
            Schedule1.SetMinMaxDate(startDate, endDate);
        }

        /// <summary>
        /// Opens the accounts dialog for the current connection and reloads the selected range if
        /// the dialog reports that a reload is needed.
        /// </summary>
        private void SetupAccounts()
        {
            this.Cursor = Cursors.WaitCursor;
            try
            {

                AccountForm form = new AccountForm();
                form.URL = ScheduleController1.WebServiceURL;
                form.AccountId = ScheduleController1.AccountId;

                form.RefreshForm();
                form.ShowDialog();

                if (form.NeedReload)
                {
                    ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd);
                }

            }
            catch (System.Web.Services.Protocols.SoapException ex)
            {
                MessageBox.Show(ex.ToString(), "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch(Exception ex)
            {
                SetErr(ex);
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Lets the user edit the service URL and account id; on OK, pending changes are saved
        /// first so they reach the old connection before the new settings are applied and data is
        /// refetched.
        /// </summary>
        private void SetupURL()
        {
            this.Cursor = Cursors.WaitCursor;

            try
            {

                SetupForm form = new SetupForm();
                form.URL = ScheduleController1.WebServiceURL;
                form.AccountId = ScheduleController1.AccountId;

                form.RefreshForm();

                if (form.ShowDialog() == DialogResult.OK)
                {
                    try
                    {
                        SaveSchedule();

                        ScheduleController1.WebServiceURL = form.URL;
                        ScheduleController1.AccountId = form.AccountId;
                        ScheduleController1.FillAppointments(MonthCalendar1.SelectionStart, MonthCalendar1.SelectionEnd);

                    }
                    catch (System.Web.Services.Protocols.SoapException ex)
                    {
                        MessageBox.Show(ex.ToString(), "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    catch (UrlInvalidException ex)
                    {
                        MessageBox.Show("The URL is not valid!", "Error!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        // Calls itself again so the dialog reappears until a usable URL is entered
                        // or the dialog is cancelled.
                        SetupURL();
                    }
                }

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Reads the url and accountid elements from the settings file; a missing file or a missing
        /// or empty url element falls back to default values.
        /// </summary>
        private void LoadConfiguration()
        {
            try
            {

                //Load configuration settings
                string fileName = AppPath() + CONFIGFILENAME;
                string url = "";
                string accountId = "";
                if (File.Exists(fileName))
                {
                    XmlDocument xDoc = new XmlDocument();
                    // With no resolver, loading the file will not fetch external resources such as
                    // DTDs referenced from it.
                    xDoc.XmlResolver = null;
                    xDoc.Load(fileName);

                    url = GetNodeValue(xDoc, "//configuration/url");
                    accountId = GetNodeValue(xDoc, @"//configuration/accountid");
                }

                //Default values
                if (url == "")
                {
                    url = "http://localhost:9096/MeldaLix/EnterpriseServices.asmx";
                    accountId = "00000000-0000-0000-0000-000000000000";
                }

                //Update the controlers data
                ScheduleController1.WebServiceURL = url;
                ScheduleController1.AccountId = accountId;

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Rewrites the settings file from scratch as a configuration root with url and accountid
        /// children, the same paths LoadConfiguration queries.
        /// </summary>
        private void SaveConfiguration()
        {
            try
            {

                //Save the configration settings
                string fileName = AppPath() + CONFIGFILENAME;
                if (File.Exists(fileName)) File.Delete(fileName);
                XmlDocument xDoc = new XmlDocument();
                System.Xml.XmlNode xNode;
                string strXml = @"<?xml version=""1.0"" ?><configuration/>";
                xDoc.LoadXml(strXml);

                //Store the values
                xNode = xDoc.CreateNode(XmlNodeType.Element, "url", "");
                xNode.InnerText = ScheduleController1.WebServiceURL;
                xDoc.DocumentElement.AppendChild(xNode);

                xNode = xDoc.CreateNode(XmlNodeType.Element, "accountid", "");
                xNode.InnerText = ScheduleController1.AccountId;
                xDoc.DocumentElement.AppendChild(xNode);

                //Save the file
                xDoc.Save(fileName);

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }
        }

        /// <summary>
        /// Runs an XPath query and returns the first match's text, or an empty string when nothing
        /// matches, which LoadConfiguration treats as "not set".
        /// </summary>
        private string GetNodeValue(System.Xml.XmlNode node, string key)
        {
            System.Xml.XmlNode xNode = node.SelectSingleNode(key);

            if (xNode == null)
            {
                return "";
            }
            else
            {
                return xNode.InnerText;
            }
        }

        /// <summary>
        /// Returns the executable's folder with a trailing backslash so a file name can be appended
        /// directly; on failure it shows the error and returns "", leaving the name relative to the
        /// current directory.
        /// </summary>
        private string AppPath()
        {
            try
            {

                string path = System.Windows.Forms.Application.ExecutablePath;
                path = new DirectoryInfo(path).Parent.FullName;
                if (!path.EndsWith(@"\")) path += @"\";
                return path;

            }
            catch (Exception ex)
            {
                SetErr(ex);
            }

            return "";
        }
        #endregion

        /// <summary>
        /// The added object is cast to Appointment before styling, so each appointment gets the
        /// default look as soon as it is added.
        /// </summary>
        private void Schedule1_AfterAppointmentAdd(object sender, Dormevo.Objects.EventArgs.AfterBaseObjectEventArgs e)
        {
            SetAppointmentAppearance((Dormevo.Objects.Appointment)e.BaseObject);
        }

        #region Properties
        /// <summary>
        /// The setter rebuilds the caption from the base title each time, so the "(modified)"
        /// suffix appears at most once and is removed when the flag clears.
        /// </summary>
        private bool Changed
        {
            get { return m_Changed; }
            set
            {
                m_Changed = value;

                //Update the form caption
                string caption = "Dormevo Schedule.NET";
                if (Changed) caption += "  (modified)";
                this.Text = caption;
            }
        }

        private ViewmodeConstants Viewmode
        {
            get { return m_Viewmode; }
            set
            {
                m_Viewmode = value;
                RefreshView();
            }
        }

        /// <summary>
        /// Returns the Sunday on or before dateValue, or the Monday after it when fullWeek is
        /// false; the time of day is kept.
        /// </summary>
        private System.DateTime WeekStart(System.DateTime dateValue, bool fullWeek)
        {
            System.DateTime returnValue;
            returnValue = dateValue.AddDays(- int.Parse(dateValue.DayOfWeek.ToString("d")));
            if (!fullWeek)
                returnValue = returnValue.AddDays(1);
            return returnValue;
        }
        private System.DateTime WeekEnd(System.DateTime dateValue, bool fullWeek)
        {
            System.DateTime returnValue;
            // Sunday plus 6 days gives Saturday; dropping one more day for a work week gives
            // Friday.
            returnValue = dateValue.AddDays(- int.Parse(dateValue.DayOfWeek.ToString("d")) + 6);
            if (!fullWeek)
                returnValue = returnValue.AddDays(-1);
            return returnValue;
        }
        private System.DateTime MonthStart(System.DateTime dateValue)
        {
            // Subtracts Day − 1 days, so the 17th moves back 16 days to the 1st, keeping the time
            // of day.
            return dateValue.AddDays(- (dateValue.Day) + 1);
        }
        private System.DateTime MonthEnd(System.DateTime dateValue)
        {
            // Builds the last day at midnight: for February in a leap year DaysInMonth gives 29.
            return new DateTime(dateValue.Year, dateValue.Month, System.DateTime.DaysInMonth(dateValue.Year, dateValue.Month));
        }
        #endregion

        #region Menu Events
        private void menuFileAccount_Click(object sender, System.EventArgs e)
        {
            SetupAccounts();
        }
        private void menuFileExit_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }
        private void menuFileSave_Click(object sender, System.EventArgs e)
        {
            SaveSchedule();
        }
        private void menuFileSetup_Click(object sender, System.EventArgs e)
        {
            SetupURL();
        }

        private void menuViewDay_Click(object sender, System.EventArgs e)
        {
            Viewmode = ViewmodeConstants.Day;
        }
        private void menuViewWorkWeek_Click(object sender, System.EventArgs e)
        {
            Viewmode = ViewmodeConstants.WorkWeek;
        }
        private void menuViewWeek_Click(object sender, System.EventArgs e)
        {
            Viewmode = ViewmodeConstants.Week;
        }
        private void menuViewMonth_Click(object sender, System.EventArgs e)
        {
            Viewmode = ViewmodeConstants.Month;
        }


        private void menuHelpAbout_Click(object sender, System.EventArgs e)
        {
            MessageBox.Show("Copyright (c) 2005 Dormevo Software", "About Dormevo Schedule.NET", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
        #endregion

        #region Error Handler
        /// <summary>
        /// Shows the text in a warning box; every event handler on this form routes its caught
        /// errors here.
        /// </summary>
        public void SetErr(string text)
        {
            MessageBox.Show(text, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
        public void SetErr(Exception ex)
        {
            // Shows the full ToString of the exception, including its type and stack trace, not
            // only its message.
            SetErr(ex.ToString());
        }
        #endregion

	}

}
