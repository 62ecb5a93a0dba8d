/*
 * Drives the C# client's main form against the running web service and checks what it shows and
 * what it saves. The constructor writes connection.xml beside the test executable, with the
 * service address and a new GUID account, and Dispose deletes it. Since xUnit builds a new
 * instance for each test, no two tests share an account. Forms run inside FormRunner.Run: events
 * on the schedule and calendar go through FormRunner.Raise, and message boxes are answered through
 * runner.Answer and recorded in runner.Messages.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Dormevo.Controls;
using WebServiceClientTest;
using Xunit;
using CSharpMainForm = WebServiceClientTestCSharp.MainForm;

namespace Dormevo.Tests
{
    /// <summary>
    /// The C# client's forms against the running web service, each test on an account of its own,
    /// named in the connection.xml that the client reads beside its executable.
    /// </summary>
    public class ClientTests : IDisposable
    {
        private readonly string Account = Guid.NewGuid().ToString();
        private readonly string ConfigFile = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "connection.xml");
        /// <summary>
        /// The Sunday that starts this week. On a Wednesday, DayOfWeek is 3, so three days are
        /// taken off; on a Sunday nothing is.
        /// </summary>
        private readonly DateTime Sunday = DateTime.Today.AddDays(-(int)DateTime.Today.DayOfWeek);
        /// <summary>
        /// A left double click at x 60, y 25 on the schedule. The first test expects it to create
        /// an appointment starting at 8:00 on the first day shown.
        /// </summary>
        private readonly MouseEventArgs FirstHour = new MouseEventArgs(MouseButtons.Left, 2, 60, 25, 0);

        public ClientTests()
        {
            File.WriteAllText(ConfigFile, "<?xml version=\"1.0\"?><configuration><url>" + ServiceClient.Address + "</url><accountid>" + Account + "</accountid></configuration>");
        }

        public void Dispose()
        {
            File.Delete(ConfigFile);
        }

        /// <summary>
        /// Loads Sunday to Saturday of this week through a separate controller, so the result is
        /// what reached the service, not what the form holds.
        /// </summary>
        private DataTable Saved()
        {
            WebServiceController controller = new WebServiceController { WebServiceURL = ServiceClient.Address, AccountId = Account };
            controller.FillAppointments(Sunday, Sunday.AddDays(6));
            return controller.DataSource.Tables["APPOINTMENT"];
        }

        [Fact]
        public void StartShowsTheWeekAndAddedAndDeletedAppointmentsAreSavedByFileSaveAndADateChange()
        {
            FormRunner.Run(runner =>
            {
                using (CSharpMainForm form = new CSharpMainForm())
                {
                    form.Show();
                    Assert.Equal(Account, form.ScheduleController1.AccountId);
                    Assert.Equal(Sunday, form.Schedule1.MinDate);
                    Assert.Equal(Sunday.AddDays(6), form.Schedule1.MaxDate);
                    // The double click adds an appointment and marks the title as modified; File
                    // Save then writes it to the service.
                    FormRunner.Raise(form.Schedule1, "OnMouseDoubleClick", FirstHour);
                    Assert.EndsWith("(modified)", form.Text);
                    form.menuFileSave.PerformClick();
                    Assert.Equal(Sunday.AddHours(8), Saved().Rows[0]["start_date"]);

                    // Clicking the same point selects the appointment, and Delete removes it. No
                    // save follows, so the empty result below shows that moving to next week
                    // writes the change. Today plus seven lies in next week, whose Sunday is this
                    // Sunday plus seven.
                    FormRunner.Raise(form.Schedule1, "OnMouseDown", FirstHour);
                    FormRunner.Raise(form.Schedule1, "OnKeyDown", new KeyEventArgs(Keys.Delete));
                    form.MonthCalendar1.SetSelectionRange(DateTime.Today.AddDays(7), DateTime.Today.AddDays(7));
                    FormRunner.Raise(form.MonthCalendar1, "OnDateSelected", new DateRangeEventArgs(DateTime.Today.AddDays(7), DateTime.Today.AddDays(7)));
                    Assert.Equal(Sunday.AddDays(7), form.Schedule1.MinDate);
                    Assert.Empty(Saved().Rows);
                }
                // No message box may appear in this test.
                Assert.Empty(runner.Messages);
            });
        }

        [Fact]
        public void ClosingAsksToSaveKeepsTheFormOnCancelAndWritesTheConnectionThatTheNextStartReads()
        {
            string other = Guid.NewGuid().ToString();
            FormRunner.Run(runner =>
            {
                CSharpMainForm form = new CSharpMainForm();
                form.Show();
                FormRunner.Raise(form.Schedule1, "OnMouseDoubleClick", FirstHour);
                // With the appointment unsaved, the first Close is answered Cancel and must leave
                // the form open. The second is answered Yes and must save and dispose it.
                runner.Answer = DialogResult.Cancel;
                form.Close();
                Assert.False(form.IsDisposed);
                runner.Answer = DialogResult.Yes;
                form.Close();
                Assert.True(form.IsDisposed);
                Assert.Single(Saved().Rows);

                form = new CSharpMainForm();
                form.Show();
                // Changing the account and closing must write it to connection.xml, where the next
                // form reads it.
                form.ScheduleController1.AccountId = other;
                form.Close();
                form = new CSharpMainForm();
                form.Show();
                Assert.Equal(other, form.ScheduleController1.AccountId);
                form.Dispose();
            });
        }

        [Fact]
        public void ViewsShowTheDayWorkWeekWeekAndMonthOfTheSelectedDate()
        {
            DateTime wednesday = new DateTime(2025, 1, 8);
            FormRunner.Run(runner =>
            {
                using (CSharpMainForm form = new CSharpMainForm())
                {
                    form.Show();
                    // Wednesday 8 January 2025 gives Day 8 to 8, Work Week Monday 6 to Friday 10,
                    // Week Sunday 5 to Saturday 11 and Month 1 to 31. The selection is reset
                    // before each view so every view starts from the same date.
                    foreach (var view in new[] { (form.menuViewDay, wednesday, wednesday), (form.menuViewWorkWeek, new DateTime(2025, 1, 6), new DateTime(2025, 1, 10)),
                        (form.menuViewWeek, new DateTime(2025, 1, 5), new DateTime(2025, 1, 11)), (form.menuViewMonth, new DateTime(2025, 1, 1), new DateTime(2025, 1, 31)) })
                    {
                        form.MonthCalendar1.SetSelectionRange(wednesday, wednesday);
                        view.Item1.PerformClick();
                        Assert.True(view.Item1.Checked);
                        Assert.Equal(view.Item2, form.Schedule1.MinDate);
                        Assert.Equal(view.Item3, form.Schedule1.MaxDate);
                    }
                    Assert.Equal(Schedule.ViewModeConstants.Month_Horizontal, form.Schedule1.ViewMode);
                    Assert.Equal(new DateTime(2025, 1, 1), form.MonthCalendar1.SelectionStart);
                    Assert.Equal(new DateTime(2025, 1, 31), form.MonthCalendar1.SelectionEnd);
                    // With a week selected, Day view shows only the first selected day, so MaxDate
                    // is 5 January.
                    form.MonthCalendar1.SetSelectionRange(new DateTime(2025, 1, 5), new DateTime(2025, 1, 11));
                    form.menuViewDay.PerformClick();
                    Assert.Equal(new DateTime(2025, 1, 5), form.Schedule1.MaxDate);
                }
            });
        }

        [Fact]
        public void AccountsAndConnectionDialogsOpenFromTheMenusAndAboutShowsTheCopyright()
        {
            // Addresses handed in turn to the setup dialog: one on port 1, then the service twice.
            // The empty queue at the end shows three dialogs were confirmed.
            var urls = new System.Collections.Generic.Queue<string>(new[] { "http://localhost:1/nothing.asmx", ServiceClient.Address, ServiceClient.Address });
            int accounts = 0;
            FormRunner.Run(runner =>
            {
                using (CSharpMainForm form = new CSharpMainForm())
                {
                    form.Show();
                    // An account dialog records its account count and closes; any other dialog is
                    // taken as the setup dialog and gets the next address and OK. The account menu
                    // is a non-public field, so it is clicked by reflection.
                    runner.OnDialog = dialog =>
                    {
                        if (dialog is AccountForm)
                        {
                            accounts = ((AccountForm)dialog).lvwAccount.Items.Count;
                            dialog.Close();
                            return;
                        }
                        SetupForm setup = (SetupForm)dialog;
                        setup.txtURL.Text = urls.Dequeue();
                        setup.cmdOK.PerformClick();
                    };
                    ((MenuItem)typeof(CSharpMainForm).GetField("menuFileAccount", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(form)).PerformClick();
                    form.menuFileSetup.PerformClick();
                    Assert.Equal(ServiceClient.Address, form.ScheduleController1.WebServiceURL);
                    form.menuHelpAbout.PerformClick();
                }
                Assert.True(accounts > 0);
                Assert.Empty(urls);
                // The messages must be exactly these, in order: two address rejections, then the
                // About text.
                Assert.Equal(new[] { "The URL is not valid!", "The URL is not valid!", "Copyright (c) 2005 Dormevo Software" }, runner.Messages);
            });
        }
    }
}
