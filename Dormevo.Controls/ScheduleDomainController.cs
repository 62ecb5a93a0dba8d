/*
 * Exposes the scheduling data layer as a component that can be dropped onto a designer surface.
 * Each public method passes its arguments unchanged to a static WebScheduler method and returns
 * whatever DataSet comes back. Schedules, rooms, providers, resources, categories, accounts,
 * account links, appearances and recurrences are all reached through this one class. Only the
 * date-range schedule query does work of its own: it builds a ScheduleDataSet and widens the
 * requested range to whole days before filling it. The connection string lives in shared static
 * configuration, not on the instance.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using Dormevo.Enterprise.Domain;
using Dormevo.Enterprise.Domain.Common;

namespace Dormevo.Controls
{
	[ToolboxItem(true), DefaultEvent("DataUpdated"), ToolboxBitmap(typeof(ScheduleDomainController))]
		[DesignTimeVisible(true), Browsable(true)]
	public class ScheduleDomainController : System.ComponentModel.Component
	{
		/// <summary>
		/// Created by InitializeComponent and released in Dispose; stays null if construction fails
		/// before InitializeComponent runs.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private string LicenseString = "";
		public ScheduleDomainController()
		{
			InitializeComponent();
			// Built once per instance from the machine name at construction time, so it reflects
			// the host that created the component.
			LicenseString = CreateLicenseString();
		}

		private string CreateLicenseString()
		{
			string ret = "";
			// PadRight pads short names to exactly 50 characters, so the fixed text that follows
			// starts at the same offset. A 6-character name gets 44 trailing spaces. A name longer
			// than 50 characters is left as is, so the prefix is longer.
			ret += System.Environment.MachineName.PadRight(50, ' ');
			ret += "LICENSE_SECRET_PLACEHOLDER";

			return ret;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// disposing is true only on an explicit Dispose call. On the finalizer path the
			// managed container is skipped because it may already have been finalized.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Setter/Getter Methods

		[Category("Data"), Browsable(true)]
		[Description("This is the connection string for SQL Server data source.")]
			public string ConnectionString
		{
			get
			{
				// ConfigValues is a type, not a field, so getting or setting this property on one
				// controller affects every other instance in the process.
				return ConfigValues.ConnectionString;
			}
			set
			{
				ConfigValues.ConnectionString = value;
			}
		}

		[Category("Data"), Browsable(true)]
		[Description("This is the name of this machine.")]
			public string MachineName
		{
			get
			{
				// Read from the environment on each access; there is no setter, so it always
				// reports the current host.
				return System.Environment.MachineName;
			}
		}
		#endregion

		#region Schedule
		public DataSet GetScheduleDataSet(
			string	accountId
			)
		{
			// Returns the account's schedules with no date or appointment filter, as WebScheduler
			// supplies them.
			return Dormevo.Enterprise.Domain.WebScheduler.GetSchedules(accountId);
		}

		
		public DataSet GetScheduleDataSet(
			string	accountId,
			DateTime startDate,
			DateTime endDate
			)
		{
			Dormevo.Enterprise.Domain.DataSets.ScheduleDataSet ret = new Dormevo.Enterprise.Domain.DataSets.ScheduleDataSet(accountId);

			// Rebuilding from year, month and day drops the time of day and yields
			// DateTimeKind.Unspecified.
			startDate = new DateTime(startDate.Year, startDate.Month, startDate.Day);
			// Moving the end to the next midnight takes in the whole last day. A start of day 5 at
			// 14:30 and an end of day 7 at 09:00 become day 5 00:00 and day 8 00:00. An end on
			// DateTime.MaxValue's day throws ArgumentOutOfRangeException.
			endDate = new DateTime(endDate.Year, endDate.Month, endDate.Day).AddDays(1);

			// The typed dataset was already bound to the account in its constructor, so only the
			// day-aligned bounds are passed here.
			ret.Fill(startDate, endDate);
			
			return ret;
		}

		
		public DataSet GetScheduleDataSet(
			string	accountId,
			string	appointmentID
			)
		{
			// Narrows the account's schedules to the given appointment ID.
			return Dormevo.Enterprise.Domain.WebScheduler.GetSchedules(accountId, appointmentID);
		}


		public void UpdateData(
			string		accountId,
			DataSet		ds
			)
		{
			// Hands back a DataSet, usually one from a GetScheduleDataSet overload edited by the
			// caller, for WebScheduler to write.
			Dormevo.Enterprise.Domain.WebScheduler.UpdateSchedules(accountId, ds);
		}
		#endregion

		#region Room
		public DataSet GetRooms(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetRooms(accountId);
		}

		public DataSet GetRooms(
			string		accountId,
			string		roomId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetRooms(accountId, roomId);
		}

		public void UpdateRooms(
			string		accountId,
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateRooms(accountId, ds);
		}
		#endregion

		#region Providers
		public DataSet GetProviders(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetProviders(accountId);
		}

		public DataSet GetProviders(
			string		accountId,
			string		providerId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetProviders(accountId, providerId);
		}

		public void UpdateProviders(
			string		accountId,
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateProviders(accountId, ds);
		}
		#endregion

		#region Resources
		public DataSet GetResources(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetResources(accountId);
		}

		public DataSet GetResources(
			string		accountId,
			string		resourceId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetResources(accountId, resourceId);
		}

		public void UpdateResources(
			string		accountId,
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateResources(accountId, ds);
		}
		#endregion

		#region Categories
		public DataSet GetCategories(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetCategories(accountId);
		}

		public DataSet GetCategories(
			string		accountId,
			string		categoryId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetCategories(accountId, categoryId);
		}

		public void UpdateCategories(
			string		accountId,
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateCategories(accountId, ds);
		}
		#endregion

		#region Accounts
		/// <summary>
		/// Returns a DataSet rather than an ID, so the caller reads the new account's details from
		/// the result.
		/// </summary>
		public DataSet CreateAccount(
			string		name,
			string		password,
			string		email,
			string		config_xml,
			DateTime	expiration,
			string		notes
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.CreateAccount(name, password, email, config_xml, expiration, notes);
		}

		public DataSet GetAccounts(
			string		accountId,
			string		name,
			string		password
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAccounts(accountId, name, password);
		}

		public DataSet GetAccountsByAccountId(
			string		accountId,
			string		password
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAccountsByAccountId(accountId, password);
		}

		public DataSet GetAccountsByLogin(
			string		name,
			string		password
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAccountsByLogin(name, password);
		}


		/// <summary>
		/// Unlike the other Update methods it takes no account ID; the rows in ds carry their own
		/// accounts.
		/// </summary>
		public void UpdateAccounts(
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateAccounts(ds);
		}
		#endregion

		#region AccountLinks
		/// <summary>
		/// The only query in the class that takes no arguments at all.
		/// </summary>
		public DataSet GetAccountLinks()
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAccountLinks();
		}

		public DataSet GetAccountLinks(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAccountLinks(accountId);
		}

		/// <summary>
		/// Looks links up from the buddy side, passing the same single account ID shape as
		/// GetAccountLinks.
		/// </summary>
		public DataSet GetAccountLinksByBuddy(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAccountLinksByBuddy(accountId);
		}

		public void UpdateAccountLinks(
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateAccountLinks(ds);
		}
		#endregion

		#region Appearances
		public DataSet GetAppearances(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAppearances(accountId);
		}

		public DataSet GetAppearances(
			string		accountId,
			string		appearanceId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetAppearances(accountId, appearanceId);
		}

		public void UpdateAppearances(
			string		accountId,
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateAppearances(accountId, ds);
		}
		#endregion

		#region Recurrences
		public DataSet GetRecurrences(
			string		accountId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetRecurrences(accountId);
		}

		public DataSet GetRecurrences(
			string		accountId,
			string		recurrenceId
			)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.GetRecurrences(accountId, recurrenceId);
		}

		public void UpdateRecurrences(
			string		accountId,
			DataSet		ds
			)
		{
			Dormevo.Enterprise.Domain.WebScheduler.UpdateRecurrences(accountId, ds);
		}
		#endregion

		#region RunStoredProcedure
		/// <summary>
		/// Private, so only code inside this class can call it; it forwards the procedure name and
		/// the parameter list in order.
		/// </summary>
		private DataSet RunStoredProcedure(string storedProcedure, ArrayList parameters)
		{
			return Dormevo.Enterprise.Domain.WebScheduler.RunStoredProcedure(storedProcedure, parameters);
		}
		#endregion

		#region Component Designer generated code
		
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion
	}
}
