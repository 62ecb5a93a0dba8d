// The README's example: the ScheduleDomainController library against the SQL Server stand-in.
using System;
using System.Data;
using System.Data.SqlClient;
using Dormevo.Controls;

class Example
{
    static void Main()
    {
        // The catalog is left empty so that "master" can be appended for the installer and
        // "DormevoExample" for the controller.
        const string server = "data source=(local);user id=sa;password=;initial catalog=";
        InstallerAction.DatabaseAction installer = new InstallerAction.DatabaseAction(new SqlConnection(server + "master"));
        // The database is created only when absent, so later runs reuse it.
        if (!installer.DatabaseExists("DormevoExample")) installer.AddDatabase("DormevoExample");

        ScheduleDomainController controller = new ScheduleDomainController();
        controller.ConnectionString = server + "DormevoExample";
        // Appending Ticks gives each run a new account name. The account_guid is read from the
        // first Account row returned.
        DataSet account = controller.CreateAccount("example" + DateTime.Now.Ticks, "secret", "", "", DateTime.Today.AddYears(1), "");
        string accountId = (string)account.Tables["Account"].Rows[0]["account_guid"];

        // Sunday is 0 in DayOfWeek, so this steps back to the latest Sunday; on a Wednesday (3) it
        // goes back 3 days. The range ends on the following Saturday.
        DateTime sunday = DateTime.Today.AddDays(-(int)DateTime.Today.DayOfWeek);
        DataSet week = controller.GetScheduleDataSet(accountId, sunday, sunday.AddDays(6));
        DataRow appointment = week.Tables["APPOINTMENT"].NewRow();
        appointment["appointment_guid"] = Guid.NewGuid().ToString();
        appointment["start_date"] = DateTime.Today.AddHours(9);
        appointment["end_date"] = DateTime.Today.AddHours(10);
        appointment["subject"] = "Planning";
        week.Tables["APPOINTMENT"].Rows.Add(appointment);
        // The new row is pending in the fetched set until UpdateData sends it.
        controller.UpdateData(accountId, week);

        // Fetching the week again shows the saved appointment.
        foreach (DataRow row in controller.GetScheduleDataSet(accountId, sunday, sunday.AddDays(6)).Tables["APPOINTMENT"].Rows)
            Console.WriteLine("{0:ddd dd MMM HH:mm}-{1:HH:mm} {2}", row["start_date"], row["end_date"], row["subject"]);
    }
}
