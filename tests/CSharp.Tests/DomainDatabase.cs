using System;
using System.Data.SqlClient;
using Dormevo.Controls;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Dormevo.Tests
{
    /// <summary>
    /// A database made by the installer's DatabaseAction on the SQL Server stand-in, which the
    /// domain then uses through ScheduleDomainController.ConnectionString.
    /// </summary>
    public class DomainDatabase : IDisposable
    {
        public const string Server = "data source=127.0.0.1;user id=sa;password=;initial catalog=";
        public readonly string Name = "domain_" + Guid.NewGuid().ToString("N").Substring(0, 8);
        public readonly ScheduleDomainController Controller = new ScheduleDomainController();

        public DomainDatabase()
        {
            new InstallerAction.DatabaseAction(new SqlConnection(Server + "master")).AddDatabase(Name);
            Controller.ConnectionString = Server + Name;
        }

        public void Dispose()
        {
            SqlConnection.ClearAllPools();
            new InstallerAction.DatabaseAction(new SqlConnection(Server + "master")).RemoveDatabase(Name);
        }
    }
}
