/*
 * Tests the schedule domain controller against a real database that the DomainDatabase fixture
 * creates once for this class. The tests cover accounts, account links, the per-account lookup
 * tables, schedule saves across related tables, day-range reads, concurrency rollback, dataset
 * constraints and stored procedures. xUnit builds a new instance for each test, so each test gets
 * a fresh random Account id and its account-scoped reads stay apart from other tests' rows in the
 * shared database. SaveAppointment is the common setup: it saves linked rows and hands back the
 * dataset read by id, which several tests then change and save again.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using Dormevo.Controls;
using Dormevo.Enterprise.Domain;
using Dormevo.Enterprise.Domain.Framework;
using System.Linq;
using Xunit;

namespace Dormevo.Tests
{
    /// <summary>
    /// The class fixture shares one DomainDatabase, and so one controller and one database, across
    /// every test here; the assembly attribute runs the tests one at a time.
    /// </summary>
    public class DomainTests : IClassFixture<DomainDatabase>
    {
        private readonly ScheduleDomainController Controller;
        /// <summary>
        /// A new Guid for each test instance, so lookups by account only see rows this test wrote.
        /// </summary>
        private readonly string Account = Guid.NewGuid().ToString();

        public DomainTests(DomainDatabase database)
        {
            Controller = database.Controller;
        }

        /// <summary>
        /// Takes alternating column name and value arguments, so the count must be even: a trailing
        /// name with no value makes columnsAndValues[i + 1] index past the end. Adding the row runs
        /// the table's constraints, which can throw, as FilledTablesEnforceTheirColumnConstraints
        /// shows.
        /// </summary>
        private static DataRow AddRow(DataTable table, params object[] columnsAndValues)
        {
            DataRow row = table.NewRow();
            for (int i = 0; i < columnsAndValues.Length; i += 2) row[(string)columnsAndValues[i]] = columnsAndValues[i + 1];
            table.Rows.Add(row);
            return row;
        }

        /// <summary>
        /// Saves one appointment in a new room, linked to a new category, and returns the dataset
        /// read back by the appointment's id. Callers can edit that dataset and pass it to
        /// UpdateData again.
        /// </summary>
        private DataSet SaveAppointment(DateTime start, string subject)
        {
            // A range of a single day is used only to get a dataset that has the schedule tables
            // and relations to add rows to.
            DataSet schedule = Controller.GetScheduleDataSet(Account, start, start);
            string id = Guid.NewGuid().ToString(), room = Guid.NewGuid().ToString(), category = Guid.NewGuid().ToString();
            // The room and category rows go in before the appointment and link rows that refer to
            // them. The dataset's relations reject a child whose parent is missing.
            AddRow(schedule.Tables["ROOM"], "room_guid", room, "name", "Room 1");
            AddRow(schedule.Tables["CATEGORY"], "category_guid", category, "name", "Work", "color", 255);
            AddRow(schedule.Tables["APPOINTMENT"], "appointment_guid", id, "room_guid", room, "start_date", start, "end_date", start.AddHours(1), "subject", subject);
            AddRow(schedule.Tables["APPOINTMENT_CATEGORY"], "appointment_guid", id, "category_guid", category);
            Controller.UpdateData(Account, schedule);
            // Reading back by id, instead of returning the dataset just sent, gives the caller the
            // rows as the database now stores them. The concurrency test relies on that when it
            // saves them again.
            return Controller.GetScheduleDataSet(Account, id);
        }

        [Fact]
        public void AccountsAreCreatedReadUpdatedAndDeleted()
        {
            string name = "user" + Guid.NewGuid().ToString("N").Substring(0, 6);
            DataSet created = Controller.CreateAccount(name, "secret", "a@b.c", "<config/>", new DateTime(2030, 1, 1), "first");
            string id = (string)created.Tables["Account"].Rows[0]["account_guid"];

            // An administrator login lists every account, a plain account's own credentials list
            // none, and a wrong administrator password lists none.
            Assert.Contains(Controller.GetAccounts("", "admin", "password").Tables["Account"].Rows.Cast(), r => (string)r["name"] == name);
            Assert.Empty(Controller.GetAccounts("", name, "secret").Tables["Account"].Rows);
            Assert.Empty(Controller.GetAccounts("", "admin", "wrong").Tables["Account"].Rows);
            // A lookup by id only returns the account when the password matches.
            Assert.Equal(name, Controller.GetAccountsByAccountId(id, "secret").Tables["Account"].Rows[0]["name"]);
            Assert.Empty(Controller.GetAccountsByAccountId(id, "wrong").Tables["Account"].Rows);

            DataSet byLogin = Controller.GetAccountsByLogin(name, "secret");
            Assert.Equal(id, byLogin.Tables["Account"].Rows[0]["account_guid"]);
            // The row from the login lookup is edited in place, so UpdateAccounts sends it as a
            // modified row.
            byLogin.Tables["Account"].Rows[0]["notes"] = "second";
            Controller.UpdateAccounts(byLogin);
            DataSet updated = Controller.GetAccountsByLogin(name, "secret");
            Assert.Equal("second", updated.Tables["Account"].Rows[0]["notes"]);

            updated.Tables["Account"].Rows[0].Delete();
            Controller.UpdateAccounts(updated);
            Assert.Empty(Controller.GetAccountsByLogin(name, "secret").Tables["Account"].Rows);
            // A null account name is refused with NoNullAllowedException, not saved.
            Assert.Throws<NoNullAllowedException>(() => Controller.CreateAccount(null, "secret", "", "", DateTime.Today, ""));
        }

        [Fact]
        public void AccountLinksAreSavedAndReadByAccountAndByBuddy()
        {
            string buddy = Guid.NewGuid().ToString();
            DataSet links = Controller.GetAccountLinks(Account);
            AddRow(links.Tables["AccountLink"], "account_link_guid", Guid.NewGuid().ToString(), "account_guid", Account, "buddy_guid", buddy);
            Controller.UpdateAccountLinks(links);

            Assert.Single(Controller.GetAccountLinks(Account).Tables["AccountLink"].Rows);
            Assert.Equal(Account, Controller.GetAccountLinksByBuddy(buddy).Tables["AccountLink"].Rows[0]["account_guid"]);
            Assert.Contains(Controller.GetAccountLinks().Tables["AccountLink"].Rows.Cast(), r => (string)r["buddy_guid"] == buddy);
        }

        /// <summary>Appearances, categories, providers, resources, rooms and recurrences: save, read all and by id, update.</summary>
        [Fact]
        public void AccountTablesAreSavedReadAllAndByIdAndUpdated()
        {
            // One entry for each account table: its name, key column, a numeric column to edit
            // (null for ROOM, which edits name instead), and the read-all, read-by-id and update
            // delegates. Controller method groups resolve to the one- or two-argument overload
            // from the delegate type.
            var kinds = new (string Table, string Key, string Number, Func<string, DataSet> All, Func<string, string, DataSet> ById, Action<string, DataSet> Update)[]
            {
                ("APPEARANCE", "appearance_guid", "back_color", Controller.GetAppearances, Controller.GetAppearances, Controller.UpdateAppearances),
                ("CATEGORY", "category_guid", "color", Controller.GetCategories, Controller.GetCategories, Controller.UpdateCategories),
                ("PROVIDER", "provider_guid", "color", Controller.GetProviders, Controller.GetProviders, Controller.UpdateProviders),
                ("RESOURCE", "resource_guid", "color", Controller.GetResources, Controller.GetResources, Controller.UpdateResources),
                ("ROOM", "room_guid", null, Controller.GetRooms, Controller.GetRooms, Controller.UpdateRooms),
                ("RECURRENCE", "recurrence_guid", "recurrence_type", a => WebScheduler.GetRecurrences(a), (a, i) => WebScheduler.GetRecurrences(a, i), WebScheduler.UpdateRecurrences),
            };
            foreach (var kind in kinds)
            {
                string id = Guid.NewGuid().ToString();
                DataSet all = kind.All(Account);
                DataTable table = all.Tables[kind.Table];
                DataRow row = table.NewRow();
                row[kind.Key] = id;
                // The name column is only set where the table has one.
                if (table.Columns.Contains("name")) row["name"] = "First";
                if (kind.Number != null) row[kind.Number] = 1;
                table.Rows.Add(row);
                kind.Update(Account, all);

                DataTable one = kind.ById(Account, id).Tables[kind.Table];
                Assert.Equal(Account, one.Rows[0]["account_guid"]);
                // The same id under another account returns no rows, so by-id reads are scoped to
                // the account as well as the id.
                Assert.Empty(kind.ById(Guid.NewGuid().ToString(), id).Tables[kind.Table].Rows);
                if (kind.Number != null) one.Rows[0][kind.Number] = 7; else one.Rows[0]["name"] = "Second";
                // The whole dataset from the by-id read is sent back, carrying the one modified
                // row.
                kind.Update(Account, one.DataSet);
                DataRow read = kind.All(Account).Tables[kind.Table].Rows.Cast().Single(r => (string)r[kind.Key] == id);
                // The 7 is boxed so both branches of the conditional are object. ROOM compares
                // "Second" against name; the others compare 7 against their numeric column.
                Assert.Equal(kind.Number != null ? (object)7 : "Second", kind.Number != null ? read[kind.Number] : read["name"]);
            }
        }

        [Fact]
        public void ScheduleIsSavedAcrossItsTablesAndReadForAccountRangeAndAppointment()
        {
            DataSet saved = SaveAppointment(new DateTime(2024, 3, 5, 9, 0, 0), "Meeting");
            DataRow appointment = saved.Tables["APPOINTMENT"].Rows[0];
            Assert.Equal("Meeting", appointment["subject"]);
            Assert.Equal(new DateTime(2024, 3, 5, 9, 0, 0), appointment["start_date"]);
            Assert.Single(saved.Tables["APPOINTMENT_CATEGORY"].Rows);
            // The returned dataset carries the relations, so the parent room and category can be
            // reached from the appointment and the link row.
            Assert.Equal("Room 1", appointment.GetParentRow("APPOINTMENT_ROOM")["name"]);
            Assert.Equal("Work", saved.Tables["APPOINTMENT_CATEGORY"].Rows[0].GetParentRow("APPOINTMENT_CATEGORY_CATEGORY")["name"]);
            Assert.Single(Controller.GetScheduleDataSet(Account).Tables["APPOINTMENT"].Rows.Cast(), r => (string)r["appointment_guid"] == (string)appointment["appointment_guid"]);

            appointment["subject"] = "Moved";
            // Deleting the link row and saving removes it from the database, not just from this
            // dataset.
            saved.Tables["APPOINTMENT_CATEGORY"].Rows[0].Delete();
            Controller.UpdateData(Account, saved);
            DataSet again = Controller.GetScheduleDataSet(Account, (string)appointment["appointment_guid"]);
            Assert.Equal("Moved", again.Tables["APPOINTMENT"].Rows[0]["subject"]);
            Assert.Empty(again.Tables["APPOINTMENT_CATEGORY"].Rows);

            again.Tables["APPOINTMENT"].Rows[0].Delete();
            Controller.UpdateData(Account, again);
            Assert.Empty(Controller.GetScheduleDataSet(Account, (string)appointment["appointment_guid"]).Tables["APPOINTMENT"].Rows);
        }

        [Fact]
        public void DateRangeTakesWholeDaysFromStartToEnd()
        {
            DateTime day = new DateTime(2024, 6, 10);
            // Four starts: the day before at 23:00, the day at 00:00, two days later at 23:30, and
            // three days later at 00:00. Each subject is its start in sortable form.
            foreach (DateTime start in new[] { day.AddDays(-1).AddHours(23), day, day.AddDays(2).AddHours(23.5), day.AddDays(3) })
                SaveAppointment(start, start.ToString("s"));
            // The query asks for day 15:00 to day+2 01:00, yet the test expects day 00:00 and
            // day+2 23:30. So the range is widened to whole days from the start date through the
            // end date, and the starts at 23:00 the day before and at 00:00 three days later fall
            // outside.
            DataTable range = Controller.GetScheduleDataSet(Account, day.AddHours(15), day.AddDays(2).AddHours(1)).Tables["APPOINTMENT"];
            Assert.Equal(new[] { day, day.AddDays(2).AddHours(23.5) }, range.Rows.Cast().Select(r => (DateTime)r["start_date"]).OrderBy(d => d));
        }

        [Fact]
        public void StaleTimeStampIsAConcurrencyViolationThatRollsTheWholeSaveBack()
        {
            DataSet first = SaveAppointment(new DateTime(2024, 4, 1, 10, 0, 0), "Original");
            string id = (string)first.Tables["APPOINTMENT"].Rows[0]["appointment_guid"];
            // A second copy of the same appointment is read before the first is saved, so its
            // stored time stamp goes stale.
            DataSet second = Controller.GetScheduleDataSet(Account, id);
            first.Tables["APPOINTMENT"].Rows[0]["subject"] = "First writer";
            Controller.UpdateData(Account, first);

            second.Tables["APPOINTMENT"].Rows[0]["subject"] = "Second writer";
            string added = Guid.NewGuid().ToString();
            // A new room is added to the stale save. Afterwards it must not exist, which shows
            // that the failed update rolled back every table, not only the appointment.
            AddRow(second.Tables["ROOM"], "room_guid", added, "name", "Added in the failed save");
            Assert.Throws<DBConcurrencyException>(() => Controller.UpdateData(Account, second));

            Assert.Equal("First writer", Controller.GetScheduleDataSet(Account, id).Tables["APPOINTMENT"].Rows[0]["subject"]);
            Assert.Empty(Controller.GetRooms(Account, added).Tables["ROOM"].Rows);
        }

        [Fact]
        public void FilledTablesEnforceTheirColumnConstraints()
        {
            DataSet saved = SaveAppointment(new DateTime(2024, 5, 1, 8, 0, 0), "Constrained");
            // categories.Rows[0] exists because SaveAppointment has just saved a category for this
            // account.
            DataTable categories = Controller.GetCategories(Account).Tables["CATEGORY"];
            // The category has no name, so adding the row throws NoNullAllowedException.
            Assert.Throws<NoNullAllowedException>(() => AddRow(categories, "category_guid", Guid.NewGuid().ToString(), "color", 1));
            // Reusing an existing category_guid breaks the key's uniqueness and throws
            // ConstraintException.
            Assert.Throws<ConstraintException>(() => AddRow(categories, "category_guid", categories.Rows[0]["category_guid"], "name", "Twice", "color", 1));
            // The link points at an appointment absent from the dataset, so the relation throws
            // InvalidConstraintException.
            Assert.Throws<InvalidConstraintException>(() => AddRow(saved.Tables["APPOINTMENT_CATEGORY"], "appointment_guid", Guid.NewGuid().ToString(), "category_guid", Guid.NewGuid().ToString()));
        }

        [Fact]
        public void RunStoredProcedureReturnsTheProceduresRows()
        {
            SaveAppointment(new DateTime(2024, 7, 1, 8, 0, 0), "Run");
            // The parameter is passed as a fixed-size char of 36, the length of a Guid in its
            // default string form.
            ArrayList parameters = new ArrayList { new StoredProcedureParameterObject { Name = "@account_guid", Type = SqlDbType.Char, Size = 36, Value = Account } };
            // The result shows the category that SaveAppointment stored; an unknown procedure name
            // surfaces as the provider's SqlException.
            DataSet result = WebScheduler.RunStoredProcedure("gb_CategorySelect", parameters);
            Assert.Equal("Work", result.Tables[0].Rows[0]["name"]);
            Assert.Throws<SqlException>(() => WebScheduler.RunStoredProcedure("gb_NoSuchProcedure", new ArrayList()));
        }
    }

    internal static class RowsExtensions
    {
        /// <summary>
        /// A named extension so the tests can write Rows.Cast() without a type argument; it yields
        /// each row as a DataRow.
        /// </summary>
        public static System.Collections.Generic.IEnumerable<DataRow> Cast(this DataRowCollection rows)
        {
            return System.Linq.Enumerable.Cast<DataRow>(rows);
        }
    }
}
