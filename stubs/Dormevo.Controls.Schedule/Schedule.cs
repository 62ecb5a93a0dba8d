// Stand-in for the maker's scheduling control, a renderer that cannot be had here: it draws the bound
// DataSet's appointments (its APPOINTMENT table) in day columns from MinDate to MaxDate over the hours
// of the day, raises AfterAppointmentAdd for each appointment it makes, and lets a person add an
// appointment (double-click a free hour) and delete one (select it, Delete key) in the bound DataSet,
// raising DataSourceUpdated. Only the members the clients use are here.
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Dormevo.Objects;
using Dormevo.Objects.EventArgs;

namespace Dormevo.Controls
{
    public class Schedule : Control
    {
        public enum ViewModeConstants
        {
            Vertical,
            DayView = Vertical,
            Month_Horizontal,
            Month = Month_Horizontal,
            MonthView = Month_Horizontal
        }

        public enum ErrorHandlingConstants
        {
            AcceptInBounds,
            ErrorsAsMessages
        }

        public delegate void AfterAppointmentEventDelegate(object sender, AfterBaseObjectEventArgs e);

        public event AfterAppointmentEventDelegate AfterAppointmentAdd;
        public event RefreshDelegate DataSourceUpdated;

        private const int HeaderHeight = 20, HourWidth = 50;
        private readonly List<Appointment> m_Appointments = new List<Appointment>();
        private Appointment m_Selected;

        public Dormevo.Objects.Appearance Appearance = new Dormevo.Objects.Appearance();
        public Dormevo.Objects.Appearance DefaultAppointmentAppearance = new Dormevo.Objects.Appearance();
        public Dormevo.Objects.Appearance DefaultAppointmentHeaderAppearance = new Dormevo.Objects.Appearance();
        public Dormevo.Objects.Appearance SelectedAppointmentAppearance = new Dormevo.Objects.Appearance();
        public Dormevo.Objects.Appearance SelectedAppointmentHeaderAppearance = new Dormevo.Objects.Appearance();
        public ScheduleHeader ColumnHeader = new ScheduleHeader();
        public ScheduleHeader RowHeader = new ScheduleHeader();
        public ScheduleHeader EventHeader = new ScheduleHeader();
        public ScheduleHeader Selector = new ScheduleHeader();
        public ScheduleVisibility Visibility = new ScheduleVisibility();
        public ScheduleAreaCollection ColoredAreaCollection = new ScheduleAreaCollection();
        public ErrorHandlingConstants ErrorHanding;
        public ViewModeConstants ViewMode;
        public string HeaderDateFormat = "d";
        public DateTime StartTime;
        public DateTime EndTime;
        public int DayLength = 24;
        public DateTime MinDate = DateTime.Today;
        public DateTime MaxDate = DateTime.Today;
        public object DataSource;

        public Schedule()
        {
            SetStyle(ControlStyles.Selectable | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        public void SetMinMaxDate(DateTime minDate, DateTime maxDate)
        {
            MinDate = minDate.Date;
            MaxDate = maxDate.Date;
            Bind();
        }

        /// <summary>Makes an appointment of every APPOINTMENT row that starts between MinDate and MaxDate.</summary>
        public void Bind()
        {
            m_Appointments.Clear();
            m_Selected = null;
            DataTable table = Appointments;
            if (table != null)
            {
                foreach (DataRow row in table.Rows)
                {
                    if (row.RowState == DataRowState.Deleted || !(row["start_date"] is DateTime)) continue;
                    DateTime start = (DateTime)row["start_date"];
                    if (start < MinDate || start >= MaxDate.AddDays(1)) continue;
                    Appointment appointment = new Appointment { Row = row, Start = start, Subject = row["subject"] as string ?? "" };
                    appointment.End = row["end_date"] is DateTime ? (DateTime)row["end_date"] : start.AddHours(1);
                    m_Appointments.Add(appointment);
                    if (AfterAppointmentAdd != null) AfterAppointmentAdd(this, new AfterBaseObjectEventArgs(appointment));
                }
            }
            Invalidate();
        }

        private DataTable Appointments
        {
            get
            {
                DataSet ds = DataSource as DataSet;
                return ds == null ? null : ds.Tables["APPOINTMENT"];
            }
        }

        private int Days { get { return Math.Max(1, (int)(MaxDate - MinDate).TotalDays + 1); } }
        private int ColumnWidth { get { return ColumnHeader.AutoFit ? Math.Max(1, (Width - HourWidth) / Days) : ColumnHeader.Size; } }
        private int HourHeight { get { return Math.Max(10, RowHeader.Size); } }
        private TimeSpan FirstTime { get { return StartTime.TimeOfDay + Visibility.FirstTime; } }

        private Rectangle Box(DateTime day, TimeSpan from, TimeSpan to)
        {
            int x = HourWidth + (int)(day.Date - MinDate).TotalDays * ColumnWidth;
            int y = HeaderHeight + (int)((from - FirstTime).TotalHours * HourHeight);
            return new Rectangle(x, y, ColumnWidth - 1, Math.Max(HourHeight / 2, (int)((to - from).TotalHours * HourHeight)));
        }

        private Rectangle Box(Appointment appointment)
        {
            return Box(appointment.Start, appointment.Start.TimeOfDay, appointment.End - appointment.Start.Date);
        }

        private Appointment AppointmentAt(Point point)
        {
            foreach (Appointment appointment in m_Appointments)
                if (Box(appointment).Contains(point))
                    return appointment;
            return null;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            g.Clear(Appearance.BackColor);
            using (Font font = new Font(Font.FontFamily, Appearance.FontSize))
            using (Pen grid = new Pen(RowHeader.Appearance.BorderColor))
            {
                for (int day = 0; day < Days; day++)
                {
                    DateTime date = MinDate.AddDays(day);
                    foreach (ScheduleArea area in ColoredAreaCollection.Areas)
                        using (Brush shade = new SolidBrush(area.Color))
                            g.FillRectangle(shade, Box(date, area.Start, area.Start.Add(TimeSpan.FromMinutes(area.Minutes))));
                    Rectangle header = new Rectangle(HourWidth + day * ColumnWidth, 0, ColumnWidth - 1, HeaderHeight - 1);
                    g.FillRectangle(SystemBrushes.Control, header);
                    g.DrawRectangle(grid, header);
                    g.DrawString(date.ToString(HeaderDateFormat), font, SystemBrushes.ControlText, header);
                }
                for (int hour = 0; hour < DayLength; hour++)
                {
                    int y = HeaderHeight + (int)((StartTime.TimeOfDay.TotalHours + hour - FirstTime.TotalHours) * HourHeight);
                    if (y < HeaderHeight) continue;
                    g.DrawLine(grid, 0, y, Width, y);
                    g.DrawString(StartTime.AddHours(hour).ToString("HH:mm"), font, SystemBrushes.ControlText, 2, y + 2);
                }
                foreach (Appointment appointment in m_Appointments)
                {
                    Rectangle box = Box(appointment);
                    using (Brush back = new SolidBrush(appointment.Appearance.BackColor2))
                        g.FillRectangle(back, box);
                    g.DrawRectangle(appointment == m_Selected ? Pens.Black : grid, box);
                    g.DrawString(appointment.Subject, font, SystemBrushes.ControlText, box);
                }
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            m_Selected = AppointmentAt(e.Location);
            Invalidate();
        }

        /// <summary>A double-click on a free hour adds a one-hour appointment there.</summary>
        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            DataTable table = Appointments;
            if (table == null || e.X < HourWidth || e.Y < HeaderHeight || AppointmentAt(e.Location) != null) return;
            int day = (e.X - HourWidth) / ColumnWidth;
            if (day >= Days) return;
            DateTime start = MinDate.AddDays(day).Add(FirstTime).AddHours((e.Y - HeaderHeight) / HourHeight);
            DataRow row = table.NewRow();
            row["appointment_guid"] = Guid.NewGuid().ToString();
            row["start_date"] = start;
            row["end_date"] = start.AddHours(1);
            row["subject"] = "New appointment";
            table.Rows.Add(row);
            Changed();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode != Keys.Delete || m_Selected == null) return;
            m_Selected.Row.Delete();
            Changed();
        }

        private void Changed()
        {
            Bind();
            if (DataSourceUpdated != null) DataSourceUpdated(this, System.EventArgs.Empty);
        }
    }
}
