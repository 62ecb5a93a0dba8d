/*
 * Typed DataSet around a single AccountLinkEntity table that can be filled whole, by account id or
 * by buddy, and saved inside one database transaction. The static Update wraps the "AccountLink"
 * table of any DataSet and saves it without stamping an account id onto rows.
 */
using System;
using System.Data;

using Dormevo.Enterprise.Domain.DataTables;
using Dormevo.Enterprise.Domain.Framework;

namespace Dormevo.Enterprise.Domain.DataSets
{
	[Serializable()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
	public class AccountLinkDataSet : DataSet
	{
		private AccountLinkEntity dtAccountLink;

		private AccountLinkDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public AccountLinkDataSet()
		{
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "AccountLinkDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/AccountLinkDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtAccountLink = new AccountLinkEntity();
			Tables.Add(dtAccountLink);
		}

		private void AddTables(DataSet ds)
		{
			// Looked up by name; a DataSet without an "AccountLink" table gives null here.
			dtAccountLink = new AccountLinkEntity(ds.Tables["AccountLink"]);
			Tables.Add(dtAccountLink);
		}

		private void SetConstraints()
		{
		}

		public void Fill()
		{
			dtAccountLink.Fill();
		}

		public void Fill(string accountId)
		{
			dtAccountLink.Fill(accountId);
		}

		public void FillByBuddy(string accountId)
		{
			dtAccountLink.FillByBuddy(accountId);
		}

		public static void Update(DataSet ds)
		{
			AccountLinkDataSet tds = new AccountLinkDataSet(ds);
			tds.Update();
		}


		public void Update()
		{
			IDbConnection conn		= DatabaseHelper.GetConnection();
			conn.Open();

			// All writes of FullUpdate share this transaction, so a failure partway rolls every
			// row back, and the connection is closed in finally either way.
			IDbTransaction trans	= conn.BeginTransaction();
			try
			{
				dtAccountLink.FullUpdate(conn, trans);
				trans.Commit();
			}
			catch( Exception ex )
			{
				trans.Rollback();
				throw ex;
			}
			finally
			{
				conn.Close();
			}
		}
	}
}
