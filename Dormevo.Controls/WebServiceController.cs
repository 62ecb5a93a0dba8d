using System;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Net;
using System.Web.Services.Protocols;
using Dormevo.Controls.Exceptions;
using Dormevo.Utility.Encryption;

namespace Dormevo.Controls
{
	/// <summary>
	/// The clients' link to the enterprise web service: loads and saves a range of appointments and
	/// the accounts, sending with each call the key that the service's ValidKey reads.
	/// </summary>
	[ToolboxItem(true), DefaultEvent("DataUpdated")]
	[DesignTimeVisible(true), Browsable(true)]
	public class WebServiceController : System.ComponentModel.Component
	{
		public delegate void DataUpdatedEventDelegate(object sender, EventArgs e);

		/// <summary>
		/// Raised after FillAppointments has set DataSource.
		/// </summary>
		public event DataUpdatedEventDelegate DataUpdated;

		private const string InvalidKeyError = "License Error. The key supplied is invalid";
		private const string ConcurrencyError = "Concurrancy Violation";
		private string m_WebServiceURL = "";
		private string m_AccountId = "";
		private DataSet m_DataSource = null;

		public WebServiceController()
		{
		}

		[Category("Data"), Description("The address of EnterpriseServices.asmx.")]
		public string WebServiceURL
		{
			get { return m_WebServiceURL; }
			set { m_WebServiceURL = value; }
		}

		[Category("Data"), Description("The account whose schedule is loaded and saved.")]
		public string AccountId
		{
			get { return m_AccountId; }
			set { m_AccountId = value; }
		}

		[Browsable(false)]
		public DataSet DataSource
		{
			get { return m_DataSource; }
		}

		/// <summary>
		/// Loads the appointments of the whole days from start to end, as ScheduleDomainController
		/// does (the service takes its range as given), and raises DataUpdated.
		/// </summary>
		public void FillAppointments(DateTime startDate, DateTime endDate)
		{
			m_DataSource = Call(service => service.GetScheduleDateRange(CreateKey(), startDate.Date, endDate.Date.AddDays(1)));
			if (DataUpdated != null)
			{
				DataUpdated(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Sends the pending changes of DataSource; nothing is sent when there are none.
		/// </summary>
		public void UpdateData()
		{
			DataSet changes = m_DataSource == null ? null : m_DataSource.GetChanges();
			if (changes == null)
			{
				return;
			}
			Call(service => { service.UpdateSchedule(CreateKey(), changes); return changes; });
			m_DataSource.AcceptChanges();
		}

		public DataSet GetAccounts(string accountId, string name, string password)
		{
			return Call(service => service.GetAccounts(CreateKey(), accountId, name, password));
		}

		/// <summary>
		/// The service refuses added account rows in UpdateAccounts, so each added row is created
		/// through CreateAccount and the other changes go through UpdateAccounts.
		/// </summary>
		public void UpdateAccounts(DataSet ds)
		{
			foreach (DataRow row in ds.Tables["account"].Select("", "", DataViewRowState.Added))
			{
				DateTime expiration = row["expiration"] is DateTime ? (DateTime)row["expiration"] : DateTime.MaxValue.Date;
				Call(service => service.CreateAccount(CreateKey(), row["name"] as string, row["password"] as string, row["email"] as string ?? "",
					row["config_xml"] as string ?? "", expiration, row["notes"] as string ?? ""));
			}
			DataSet changes = ds.GetChanges(DataRowState.Modified | DataRowState.Deleted);
			if (changes != null)
			{
				Call(service => { service.UpdateAccounts(CreateKey(), changes); return changes; });
			}
			ds.AcceptChanges();
		}

		/// <summary>
		/// The key that ValidKey reads: the lengths of the UTC date (en-US form), this machine's
		/// name and the account id as four digits each, then the three values, encrypted.
		/// </summary>
		internal string CreateKey()
		{
			return CreateKey(DateTime.UtcNow, Environment.MachineName, m_AccountId ?? "");
		}

		internal static string CreateKey(DateTime utc, string machine, string account)
		{
			string date = utc.ToString(new CultureInfo("en-US", false));
			string key = date.Length.ToString("0000") + machine.Length.ToString("0000") + account.Length.ToString("0000") + date + machine + account;
			return CustomEncryption.EncryptString(key, "ENCRYPTION_KEY_PLACEHOLDER");
		}

		/// <summary>
		/// Maps the failures of a call: an address that is malformed or where no service answers
		/// is UrlInvalidException; the service's licence and concurrency faults are
		/// DormevoLicenseException and DBConcurrencyViolation; other faults stay SoapException.
		/// </summary>
		private DataSet Call(Func<EnterpriseServices, DataSet> call)
		{
			Uri uri;
			if (!Uri.TryCreate(m_WebServiceURL, UriKind.Absolute, out uri) || (uri.Scheme != Uri.UriSchemeHttp && uri.Scheme != Uri.UriSchemeHttps))
			{
				throw new UrlInvalidException("The URL is not valid: " + m_WebServiceURL, null);
			}
			try
			{
				return call(new EnterpriseServices(m_WebServiceURL));
			}
			catch (SoapException ex)
			{
				if (ex.Message.Contains(InvalidKeyError))
					throw new DormevoLicenseException(ex.Message, ex);
				if (ex.Message.Contains(ConcurrencyError))
					throw new DBConcurrencyViolation(ex.Message, ex);
				throw;
			}
			catch (WebException ex)
			{
				throw new UrlInvalidException("No service answers at " + m_WebServiceURL, ex);
			}
			catch (InvalidOperationException ex)
			{
				throw new UrlInvalidException("No service answers at " + m_WebServiceURL, ex);
			}
		}
	}
}
