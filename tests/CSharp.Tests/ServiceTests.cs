/*
 * Tests the scheduling web service end to end through two clients: the WebServiceController used
 * by the controls, and ServiceClient, a SOAP proxy that adds the remaining web methods to
 * EnterpriseServices. Both point at the same service. The Key property makes a new key for the
 * controller's random account each time it is read. The tests cover reading and saving schedules
 * and lookup tables, account handling, key rejection by time window and machine name, refusal of
 * added account rows, and the concurrency fault raised when a stale row is saved.
 */
using System;
using System.Data;
using System.Linq;
using System.Web.Services.Protocols;
using Dormevo.Controls;
using Dormevo.Controls.Exceptions;
using Xunit;

namespace Dormevo.Tests
{
    /// <summary>The rest of the service's web methods, for these tests.</summary>
    public class ServiceClient : EnterpriseServices
    {
        /// <summary>
        /// Both the proxy and every WebServiceController in ServiceTests use this address, so they
        /// reach the same service and data.
        /// </summary>
        public const string Address = "http://localhost:9096/MeldaLix/EnterpriseServices.asmx";

        public ServiceClient() : base(Address) { }

        /// <summary>
        /// Invoke returns the web method's results as an array; the first element is the DataSet it
        /// returns.
        /// </summary>
        private DataSet Get(string method, params object[] args) { return (DataSet)Invoke(method, args)[0]; }

        /// <summary>
        /// Each attribute names the SOAP action the service matches, and each wrapper passes its
        /// arguments to Invoke in the web method's parameter order.
        /// </summary>
        [SoapDocumentMethod("http://tempuri.org/GetSchedule")] public DataSet GetSchedule(string key) { return Get("GetSchedule", key); }
        [SoapDocumentMethod("http://tempuri.org/GetProviders")] public DataSet GetProviders(string key) { return Get("GetProviders", key); }
        [SoapDocumentMethod("http://tempuri.org/UpdateProviders")] public void UpdateProviders(string key, DataSet ds) { Invoke("UpdateProviders", new object[] { key, ds }); }
        [SoapDocumentMethod("http://tempuri.org/GetResources")] public DataSet GetResources(string key) { return Get("GetResources", key); }
        [SoapDocumentMethod("http://tempuri.org/UpdateResources")] public void UpdateResources(string key, DataSet ds) { Invoke("UpdateResources", new object[] { key, ds }); }
        [SoapDocumentMethod("http://tempuri.org/GetRooms")] public DataSet GetRooms(string key) { return Get("GetRooms", key); }
        [SoapDocumentMethod("http://tempuri.org/UpdateRooms")] public void UpdateRooms(string key, DataSet ds) { Invoke("UpdateRooms", new object[] { key, ds }); }
        [SoapDocumentMethod("http://tempuri.org/GetCategories")] public DataSet GetCategories(string key) { return Get("GetCategories", key); }
        [SoapDocumentMethod("http://tempuri.org/UpdateCategories")] public void UpdateCategories(string key, DataSet ds) { Invoke("UpdateCategories", new object[] { key, ds }); }
        [SoapDocumentMethod("http://tempuri.org/GetAccountsByAccountId")] public DataSet GetAccountsByAccountId(string key, string accountId, string password) { return Get("GetAccountsByAccountId", key, accountId, password); }
        [SoapDocumentMethod("http://tempuri.org/GetAccountsByLogin")] public DataSet GetAccountsByLogin(string key, string name, string password) { return Get("GetAccountsByLogin", key, name, password); }
    }

    /// <summary>Through the service as the MeldaLix web application runs it (the test command starts the server side).</summary>
    public class ServiceTests
    {
        private readonly ServiceClient Service = new ServiceClient();
        /// <summary>
        /// A random account id for each test instance, so schedules and lookups made by one test
        /// start empty and don't meet other tests' rows.
        /// </summary>
        private readonly WebServiceController Controller = new WebServiceController { WebServiceURL = ServiceClient.Address, AccountId = Guid.NewGuid().ToString() };
        private readonly DateTime Monday = new DateTime(2025, 3, 3);

        /// <summary>
        /// A getter, not a field: each read makes a new key at the current time, so keys used later
        /// in a test are not aged.
        /// </summary>
        private string Key { get { return Controller.CreateKey(); } }

        /// <summary>
        /// Adds a Monday 09:00 to 10:00 appointment to the controller's loaded table without saving
        /// it. Every caller fills first and then calls UpdateData to send the row.
        /// </summary>
        private DataRow AddAppointment(WebServiceController controller, string subject)
        {
            DataTable appointments = controller.DataSource.Tables["APPOINTMENT"];
            DataRow row = appointments.NewRow();
            row["appointment_guid"] = Guid.NewGuid().ToString();
            row["start_date"] = Monday.AddHours(9);
            row["end_date"] = Monday.AddHours(10);
            row["subject"] = subject;
            appointments.Rows.Add(row);
            return row;
        }

        [Fact]
        public void AValidKeyReadsAndSavesASchedule()
        {
            Controller.FillAppointments(Monday, Monday.AddDays(6));
            // The fresh account has nothing scheduled that week.
            Assert.Empty(Controller.DataSource.Tables["APPOINTMENT"].Rows);
            string id = (string)AddAppointment(Controller, "Over SOAP")["appointment_guid"];
            Controller.UpdateData();

            Controller.FillAppointments(Monday, Monday.AddDays(6));
            Assert.Equal("Over SOAP", Controller.DataSource.Tables["APPOINTMENT"].Rows[0]["subject"]);
            // The row was added without account_guid, yet the service stores it under the
            // controller's AccountId.
            Assert.Equal(Controller.AccountId, Service.GetSchedule(Key).Tables["APPOINTMENT"].Rows.Cast<DataRow>().Single(r => (string)r["appointment_guid"] == id)["account_guid"]);
            // The following week is empty, so FillAppointments only loads rows inside its range.
            Controller.FillAppointments(Monday.AddDays(7), Monday.AddDays(13));
            Assert.Empty(Controller.DataSource.Tables["APPOINTMENT"].Rows);
        }

        [Fact]
        public void ProvidersResourcesRoomsAndCategoriesAreReadAndSaved()
        {
            var kinds = new (string Table, Func<string, DataSet> Get, Action<string, DataSet> Update)[]
            {
                ("PROVIDER", Service.GetProviders, Service.UpdateProviders), ("RESOURCE", Service.GetResources, Service.UpdateResources),
                ("ROOM", Service.GetRooms, Service.UpdateRooms), ("CATEGORY", Service.GetCategories, Service.UpdateCategories),
            };
            foreach (var kind in kinds)
            {
                DataSet ds = kind.Get(Key);
                DataTable table = ds.Tables[kind.Table];
                DataRow row = table.NewRow();
                // The key column name is taken from the table name, so "PROVIDER" becomes
                // "provider_guid".
                row[kind.Table.ToLower() + "_guid"] = Guid.NewGuid().ToString();
                row["name"] = kind.Table + " one";
                if (table.Columns.Contains("color")) row["color"] = 3;
                table.Rows.Add(row);
                kind.Update(Key, ds);
                // Rows[0] can only be the new row because the key's account starts with no rows of
                // this kind.
                Assert.Equal(kind.Table + " one", kind.Get(Key).Tables[kind.Table].Rows[0]["name"]);
            }
        }

        [Fact]
        public void AccountsAreCreatedAndReadByAdministratorIdAndLoginAndUpdated()
        {
            string name = "svc" + Guid.NewGuid().ToString("N").Substring(0, 8);
            string id = (string)Service.CreateAccount(Key, name, "pw", "", "", new DateTime(2030, 1, 1), "").Tables["Account"].Rows[0]["account_guid"];
            // The listing uses the administrator login; the new account's own id and password also
            // read it back.
            Assert.Contains(Service.GetAccounts(Key, "", "admin", "password").Tables["Account"].Rows.Cast<DataRow>(), r => (string)r["name"] == name);
            Assert.Equal(name, Service.GetAccountsByAccountId(Key, id, "pw").Tables["Account"].Rows[0]["name"]);
            DataSet login = Service.GetAccountsByLogin(Key, name, "pw");
            login.Tables["Account"].Rows[0]["notes"] = "changed";
            Service.UpdateAccounts(Key, login);
            Assert.Equal("changed", Service.GetAccountsByLogin(Key, name, "pw").Tables["Account"].Rows[0]["notes"]);
        }

        [Fact]
        public void KeysThatDoNotDecryptAreOutOfTimeOrNameAnotherMachineAreLicenceFaults()
        {
            // Four rejected keys: text that is not a key, a key 31 minutes old, a key 31 minutes
            // in the future, and a key made for another machine name. All four fail with the same
            // licence message.
            foreach (string key in new[] { "not a key", WebServiceController.CreateKey(DateTime.UtcNow.AddMinutes(-31), Environment.MachineName, Controller.AccountId),
                WebServiceController.CreateKey(DateTime.UtcNow.AddMinutes(31), Environment.MachineName, Controller.AccountId), WebServiceController.CreateKey(DateTime.UtcNow, "unlisted-machine", Controller.AccountId) })
            {
                SoapException fault = Assert.Throws<SoapException>(() => Service.GetSchedule(key));
                Assert.Contains("License Error. The key supplied is invalid", fault.Message);
            }
            // A key 29 minutes old is still accepted, so the limit lies between 29 and 31 minutes.
            Assert.NotNull(Service.GetSchedule(WebServiceController.CreateKey(DateTime.UtcNow.AddMinutes(-29), Environment.MachineName, Controller.AccountId)));
        }

        [Fact]
        public void AnUpdateCarryingAddedAccountRowsIsRefused()
        {
            Controller.FillAppointments(Monday, Monday);
            // A copy, so adding the extra table leaves the controller's DataSource unchanged.
            DataSet ds = Controller.DataSource.Copy();
            // One added row in a table named "account" is enough for the service to refuse the
            // whole update.
            DataTable account = ds.Tables.Add("account");
            account.Columns.Add("account_guid");
            account.Rows.Add(Guid.NewGuid().ToString());
            SoapException fault = Assert.Throws<SoapException>(() => Service.UpdateSchedule(Key, ds));
            Assert.Contains("Account rows cannot be added to the dataset!", fault.Message);
        }

        [Fact]
        public void AStaleTimeStampIsTheConcurrencyFault()
        {
            Controller.FillAppointments(Monday, Monday);
            AddAppointment(Controller, "Shared");
            Controller.UpdateData();
            // A second controller on the same account, which loads its own copy of the appointment
            // before the first controller saves.
            WebServiceController other = new WebServiceController { WebServiceURL = ServiceClient.Address, AccountId = Controller.AccountId };
            Controller.FillAppointments(Monday, Monday);
            other.FillAppointments(Monday, Monday);
            Controller.DataSource.Tables["APPOINTMENT"].Rows[0]["subject"] = "First";
            Controller.UpdateData();
            other.DataSource.Tables["APPOINTMENT"].Rows[0]["subject"] = "Second";
            // The stale save comes back from the controller as DBConcurrencyViolation, not as the
            // ADO.NET DBConcurrencyException seen in the domain tests.
            Assert.Throws<DBConcurrencyViolation>(() => other.UpdateData());
            Controller.FillAppointments(Monday, Monday);
            // The first writer's subject remains stored after the refused save.
            Assert.Equal("First", Controller.DataSource.Tables["APPOINTMENT"].Rows[0]["subject"]);
        }
    }
}
