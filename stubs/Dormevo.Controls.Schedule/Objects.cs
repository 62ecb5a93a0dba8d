// Stand-in for the maker's Dormevo.Objects types that the clients use with the scheduling control
// (the control itself cannot be had): plain holders of the settings the clients make.
using System;
using System.Data;
using System.Drawing;

namespace Dormevo.Objects
{
    public delegate void RefreshDelegate(object sender, System.EventArgs e);

    public enum GradientStyleConstants
    {
        None,
        Vertical,
        Horizontal,
        Diagonal,
        VerticalBackwardDiagonal
    }

    /// <summary>The look of one part of the schedule; each part uses the settings that fit it.</summary>
    public class Appearance
    {
        public float FontSize = 8.25F;
        public bool FontBold;
        public Color ForeColor = SystemColors.ControlText;
        public Color BackColor = SystemColors.Window;
        public Color BackColor2 = SystemColors.Window;
        public Color BorderColor = SystemColors.ControlDark;
        public GradientStyleConstants BackGradientStyle;
        public StringAlignment Alignment;
        public int BorderWidth = 1;
        public int ShadowSize;
        public int Transparency;
        public bool IsRound;
    }

    /// <summary>The column and row headers, the event header and the selector.</summary>
    public class ScheduleHeader
    {
        public Appearance Appearance = new Appearance();
        public Appearance ExpandAppearance = new Appearance();
        public int Size = 20;
        public bool AutoFit;
        public bool AllowExpand;
    }

    public class BaseObject
    {
        public Appearance Appearance = new Appearance();
    }

    public class AppointmentHeader
    {
        public enum HeaderTypeConstants
        {
            Text,
            Left
        }

        public Appearance Appearance = new Appearance();
        public HeaderTypeConstants HeaderType;
    }

    /// <summary>An appointment the control shows: one row of the bound APPOINTMENT table.</summary>
    public class Appointment : BaseObject
    {
        public AppointmentHeader Header = new AppointmentHeader();
        internal DataRow Row;
        internal DateTime Start, End;
        internal string Subject;
    }

    /// <summary>A shaded stretch of the day, from a time of day for a number of minutes.</summary>
    public class ScheduleArea : BaseObject
    {
        internal Color Color;
        internal TimeSpan Start;
        internal int Minutes;
    }

    public class ScheduleAreaCollection
    {
        internal readonly System.Collections.Generic.List<ScheduleArea> Areas = new System.Collections.Generic.List<ScheduleArea>();

        public ScheduleArea Add(string text, Color color, DateTime start, int minutes)
        {
            ScheduleArea area = new ScheduleArea { Color = color, Start = start.TimeOfDay, Minutes = minutes };
            Areas.Add(area);
            return area;
        }
    }

    /// <summary>Which hour the control shows first.</summary>
    public class ScheduleVisibility
    {
        internal TimeSpan FirstTime;

        public void ShowTime(DateTime time)
        {
            FirstTime = time.TimeOfDay;
        }
    }
}

namespace Dormevo.Objects.EventArgs
{
    public class AfterBaseObjectEventArgs : System.EventArgs
    {
        public readonly BaseObject BaseObject;

        public AfterBaseObjectEventArgs(BaseObject baseObject)
        {
            BaseObject = baseObject;
        }
    }
}
