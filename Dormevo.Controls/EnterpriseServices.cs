/*
 * Calls five web methods of the enterprise service over SOAP. Each wrapper packs its arguments
 * into an object array in declared order and passes it to Invoke. Where a method returns data, the
 * wrapper casts the first returned value to DataSet. The address passed to the constructor
 * receives every call.
 */
using System;
using System.Data;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace Dormevo.Controls
{
	/// <summary>
	/// SOAP client of the enterprise web service, for the web methods that WebServiceController uses.
	/// </summary>
	[WebServiceBinding(Name = "EnterpriseServiceSoap", Namespace = "http://tempuri.org/")]
	public class EnterpriseServices : SoapHttpClientProtocol
	{
		/// <summary>
		/// WebServiceController checks that the address is an absolute http or https address, then
		/// builds a new instance for each call.
		/// </summary>
		public EnterpriseServices(string url)
		{
			this.Url = url;
		}

		[SoapDocumentMethod("http://tempuri.org/GetScheduleDateRange")]
		public DataSet GetScheduleDateRange(string key, DateTime startDate, DateTime endDate)
		{
			// Invoke returns the result values with the method's return value first, so index 0
			// holds the DataSet.
			return (DataSet)Invoke("GetScheduleDateRange", new object[] { key, startDate, endDate })[0];
		}

		[SoapDocumentMethod("http://tempuri.org/UpdateSchedule")]
		public void UpdateSchedule(string key, DataSet ds)
		{
			Invoke("UpdateSchedule", new object[] { key, ds });
		}

		[SoapDocumentMethod("http://tempuri.org/CreateAccount")]
		public DataSet CreateAccount(string key, string name, string password, string email, string config_xml, DateTime expiration, string notes)
		{
			return (DataSet)Invoke("CreateAccount", new object[] { key, name, password, email, config_xml, expiration, notes })[0];
		}

		[SoapDocumentMethod("http://tempuri.org/GetAccounts")]
		public DataSet GetAccounts(string key, string accountId, string name, string password)
		{
			return (DataSet)Invoke("GetAccounts", new object[] { key, accountId, name, password })[0];
		}

		[SoapDocumentMethod("http://tempuri.org/UpdateAccounts")]
		public void UpdateAccounts(string key, DataSet ds)
		{
			Invoke("UpdateAccounts", new object[] { key, ds });
		}
	}
}
