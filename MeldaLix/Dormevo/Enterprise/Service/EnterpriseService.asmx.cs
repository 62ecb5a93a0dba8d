/*
 * Exposes SOAP web methods that read and save scheduler and account data as DataSets, with each
 * call gated by an encrypted license key. ValidKey decrypts the key, checks its embedded timestamp
 * and machine value, and stores the embedded account id in the instance field AccountId. The
 * scheduler calls in WebScheduler then read that field, so the key check must run before them in
 * the same request. Update methods first reject null input and any new account rows, then validate
 * the key, and translate DBConcurrencyException into a SOAP fault.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.Services;
using System.Xml;
using System.Xml.Serialization;
using System.Globalization;
using System.Security.Cryptography;
using Dormevo.Enterprise.Domain;
using Dormevo.Enterprise.Domain.Common;
using Dormevo.Enterprise.SoapExceptions;

namespace Dormevo.Enterprise.Service 
{
	public class EnterpriseService : System.Web.Services.WebService
	{

		#region =	Constructors	=
		public EnterpriseService()
		{
			InitializeComponent();
		}
		#endregion
		#region =	Constants 	=
		private const string InvalidKeyError = "License Error. The key supplied is invalid";
		private const string InvalidDatasetError = "License Error. Only 10 or less appointments can be retrieved with the shareware version!";
        #endregion 

        #region =	Private Variables 	=
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		/// <summary>
		/// Filled in by ValidKey from the decrypted key; the Get and Update methods pass it to
		/// WebScheduler, so it is only meaningful after ValidKey has run on this instance.
		/// </summary>
		private String AccountId = "";
		#endregion

        #region SCHEDULER SERVICES
        #region =  Get and Update Public Methods  =
        [ WebMethod ]
        public DataSet GetSchedule(string key)
        {
            // ValidKey is evaluated first because it sets AccountId, which the WebScheduler call
            // on the next line reads.
            if (ValidKey(key))
                return ValidDataset(WebScheduler.GetSchedules(AccountId));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }

        [ WebMethod ]
        public DataSet GetScheduleDateRange(string key, DateTime startDate, DateTime endDate)
        {
            if (ValidKey(key))
                return ValidDataset(WebScheduler.GetSchedules(AccountId, startDate, endDate));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }
        [WebMethod]
        public void UpdateSchedule(string key, DataSet ds)
        {
            // A null DataSet returns silently, before the key is checked, so no fault is raised
            // for it.
            if (ds == null)
                return;
            // Runs before the key check, so a DataSet with newly added account rows is rejected
            // even when the key is valid.
            if (this.InvalidAccountAccess(ds))
                throw new AccountSecurityException("Account rows cannot be added to the dataset!",
                    new XmlQualifiedName("Dormevo") );
            // Only DBConcurrencyException is mapped; a LicenseSoapException thrown inside the try
            // is not caught by it and reaches the caller unchanged.
            try
            {
                if (ValidKey(key))
                    WebScheduler.UpdateSchedules(AccountId, ds);
                else
                    throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
            }
            catch (DBConcurrencyException)
            {
                // The concurrency error becomes a SOAP fault so the client gets a typed failure
                // rather than a generic server error.
                throw new DBConcurrancySoapException("Concurrancy Violation",
                    new XmlQualifiedName("Dormevo") );
            }
        }

        [WebMethod]
        public DataSet GetProviders(string key)
        {
            if (ValidKey(key))
                return ValidDataset(WebScheduler.GetProviders(AccountId));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }
        
        [WebMethod]
        public void UpdateProviders(string key, DataSet ds)
        {
            // Same order as UpdateSchedule: null check, added-account-row check, key check, then
            // the save under the concurrency mapping.
            if (ds == null)
                return;
            if (this.InvalidAccountAccess(ds))
                throw new AccountSecurityException("Account rows cannot be added to the dataset!",
                    new XmlQualifiedName("Dormevo") );
            try
            {
                if (ValidKey(key))
                    WebScheduler.UpdateProviders(AccountId, ds);
                else
                    throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
            }
            catch (DBConcurrencyException)
            {
                throw new DBConcurrancySoapException("Concurrancy Violation",
                    new XmlQualifiedName("Dormevo") );
            }
        }

        [WebMethod]
        public DataSet GetResources(string key)
        {
            if (ValidKey(key))
                return ValidDataset(WebScheduler.GetResources(AccountId));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }
        [WebMethod]
        public void UpdateResources(string key, DataSet ds)
        {
            if (ds == null)
                return;
            if (this.InvalidAccountAccess(ds))
                throw new AccountSecurityException("Account rows cannot be added to the dataset!",
                    new XmlQualifiedName("Dormevo") );
            try
            {
                if (ValidKey(key))
                    WebScheduler.UpdateResources(AccountId, ds);
                else
                    throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
            }
            catch (DBConcurrencyException)
            {
                throw new DBConcurrancySoapException("Concurrancy Violation",
                    new XmlQualifiedName("Dormevo") );
            }
        }

        [WebMethod]
        public DataSet GetRooms(string key)
        {
            if (ValidKey(key))
                return ValidDataset(WebScheduler.GetRooms(AccountId));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }

        [WebMethod]
        public void UpdateRooms(string key, DataSet ds)
        {
            if (ds == null)
                return;
            if (this.InvalidAccountAccess(ds))
                throw new AccountSecurityException("Account rows cannot be added to the dataset!",
                    new XmlQualifiedName("Dormevo") );
            try
            {
                if (ValidKey(key))
                    WebScheduler.UpdateRooms(AccountId, ds);
                else
                    throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
            }
            catch (DBConcurrencyException)
            {
                throw new DBConcurrancySoapException("Concurrancy Violation",
                    new XmlQualifiedName("Dormevo") );
            }
        }

        [WebMethod]
        public DataSet GetCategories(string key)
        {
            if (ValidKey(key))
                return ValidDataset(WebScheduler.GetCategories(AccountId));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }

        [WebMethod]
        public void UpdateCategories(string key, DataSet ds)
        {
            if (ds == null)
                return;
            if (this.InvalidAccountAccess(ds))
                throw new AccountSecurityException("Account rows cannot be added to the dataset!",
                    new XmlQualifiedName("Dormevo") );
            try
            {
                if (ValidKey(key))
                    WebScheduler.UpdateCategories(AccountId, ds);
                else
                    throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
            }
            catch (DBConcurrencyException)
            {
                throw new DBConcurrancySoapException("Concurrancy Violation",
                    new XmlQualifiedName("Dormevo") );
            }
        }
        [WebMethod]
        public DataSet CreateAccount(string key, string name, string password, 
            string email, string config_xml, DateTime expiration, string notes)
        {
            // Account creation takes no AccountId; the key is only checked for validity, though
            // ValidKey still overwrites the field as a side effect.
            if (ValidKey(key))
                return ValidDataset(WebScheduler.CreateAccount(name, password, email, config_xml, expiration, notes));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }
        [WebMethod]
        public DataSet GetAccounts(string key, string accountId, string name, string password)
        {
            // The account id searched comes from the parameter, not from the one decoded out of
            // the key.
            if (ValidKey(key))
                return ValidDataset(WebScheduler.GetAccounts(accountId, name, password));
            else
                throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
        }
        [WebMethod]
        public DataSet GetAccountsByAccountId(string key, string accountId, string password)
        {
                return ValidDataset(WebScheduler.GetAccountsByAccountId(accountId, password));
        }
        [WebMethod]
        public DataSet GetAccountsByLogin(string key, string name, string password)
        {
                return ValidDataset(WebScheduler.GetAccountsByLogin(name, password));
        }

        [WebMethod]
        public void UpdateAccounts(string key, DataSet ds)
        {
            if (ds == null)
                return;
            if (this.InvalidAccountAccess(ds))
                throw new AccountSecurityException("Account rows cannot be added to the dataset!",
                    new XmlQualifiedName("Dormevo") );
            try
            {
                if (ValidKey(key))
                    WebScheduler.UpdateAccounts(ds);
                else
                    throw new LicenseSoapException(InvalidKeyError, new XmlQualifiedName("Dormevo") );
            }
            catch (DBConcurrencyException)
            {
                throw new DBConcurrancySoapException("Concurrancy Violation",
                    new XmlQualifiedName("Dormevo") );
            }
        }
        #endregion
        #endregion //END SCHEDULER SERVICES

        #region =	Web Services Code	=
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// components stays null because InitializeComponent does nothing, so this guard
			// normally skips the dispose.
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}


        #endregion

        #region =	Private Methods 	=

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        }

        /// <summary>
        /// Returns true only when the key decrypts, its three length headers and fields parse, its
        /// timestamp is within 30 minutes of now, and ConfigValues accepts the embedded machine
        /// value.
        /// </summary>
        private bool ValidKey(string key)
        {
            // Fixed en-US culture means the date text is read in month-first order whatever the
            // server culture is.
            IFormatProvider format = new CultureInfo("en-US", false);
            string macValue;
            DateTime date;
            // A key that does not decrypt or parse is an invalid key, not a server error.
            try
            {
                string val = Dormevo.Utility.Encryption.CustomEncryption.DecryptString(key, "ENCRYPTION_KEY_PLACEHOLDER");
                // The decrypted text starts with three 4-character length fields: date, machine
                // value, account id. For headers 0019, 0012 and 0005 the date is characters 12 to
                // 30, the machine value 31 to 42 and the account id 43 to 47.
                int dateLength = this.GetIntlInteger(val.Substring(0, 4));
                int macAddressLength = this.GetIntlInteger(val.Substring(4, 4));
                int acctIdLength = this.GetIntlInteger(val.Substring(8, 4));
                // An unparsable header yields 0 from GetIntlInteger, giving an empty field; a
                // too-long length makes Substring throw, which the catch turns into false.
                string dateValue = val.Substring(12, dateLength);
                macValue = val.Substring(12+dateLength, macAddressLength);
                // AccountId is assigned before the date is parsed, so a key whose date fails to
                // parse can still have changed the field before false is returned.
                this.AccountId = val.Substring(12+dateLength+macAddressLength, acctIdLength);
                date = DateTime.Parse(dateValue,format);
            }
            catch (Exception)
            {
                // Decryption, substring and parse failures all end here as an invalid key rather
                // than a server error.
                return false;
            }
            // The parsed time is compared with UtcNow, so the key's timestamp is taken as UTC. A
            // key stamped 40 minutes ago gives 40 and fails; one stamped 10 minutes in the future
            // gives -10 and passes.
            TimeSpan ts = DateTime.UtcNow.Subtract(date);
            // Both bounds are inclusive, allowing 30 minutes of clock drift either way.
            if(ts.TotalMinutes >= -30 && ts.TotalMinutes <=30)
                return ConfigValues.ValidMachine(macValue);
            else
                return false;
        }
        /// <summary>
        /// Parses a length header with a fixed '.' separator so the result does not depend on the
        /// server's culture; any text that does not parse gives 0 instead of an exception.
        /// </summary>
        private int GetIntlInteger(string value)
        {
            NumberFormatInfo fInfo = new NumberFormatInfo();
            fInfo.CurrencyDecimalDigits = 0;
            fInfo.CurrencyDecimalSeparator = ".";
            fInfo.NumberDecimalDigits = 0;
            fInfo.NumberDecimalSeparator = ".";
            try
            {
                // Uses the default integer style, so "0019" parses to 19 and surrounding
                // whitespace or a leading sign is accepted.
                return Int32.Parse(value,fInfo);
            }
            catch (System.Exception)
            {
                return 0;
            }
        }
        private DataSet ValidDataset(DataSet ds)
        {
            return ds;
        }
        /// <summary>
        /// they cannot add records to the account table that are not theirs.
        /// </summary>
        /// <param name="dataset"></param>
        /// <returns></returns>
        private bool InvalidAccountAccess(DataSet dataset)
        {
            // A DataSet without a table named account cannot carry account rows, so it passes.
            if (!dataset.Tables.Contains("account"))
                return false;

            // Only rows in the Added state count; modified or deleted account rows do not trigger
            // the rejection.
            foreach(DataRow row in dataset.Tables["account"].Rows)
            {
                // The first added row found is enough to reject the whole DataSet.
                if (row.RowState == DataRowState.Added)
                    return true;
            }
            return false;
        }
        #endregion

    }
}
