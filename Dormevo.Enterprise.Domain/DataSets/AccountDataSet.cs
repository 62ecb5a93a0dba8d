/*
 * Typed DataSet around a single AccountEntity table, filled by account id, by login or by both,
 * and saved inside one database transaction. The static Update wraps the "Account" table of any
 * DataSet and saves it; unlike the account-scoped sets, it stamps no account id onto rows.
 */
using System;
using System.Data;

using Dormevo.Enterprise.Domain.DataTables;
using Dormevo.Enterprise.Domain.Framework;

namespace Dormevo.Enterprise.Domain.DataSets
{
	[Serializable()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
	public class AccountDataSet : DataSet
	{
		private AccountEntity dtAccount;

		private AccountDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public AccountDataSet()
		{
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "AccountDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/AccountDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtAccount = new AccountEntity();
			Tables.Add(dtAccount);
		}

		private void AddTables(DataSet ds)
		{
			// The lookup is by name; a DataSet with no "Account" table gives null here.
			dtAccount = new AccountEntity(ds.Tables["Account"]);
			Tables.Add(dtAccount);
		}

		private void SetConstraints()
		{
		}

		public void Fill(string accountId, string name, string password)
		{
			dtAccount.Fill(accountId, name, password);
		}

		public void FillByAccountId(string accountId, string password)
		{
			dtAccount.FillByAccountId(accountId, password);
		}
		
		public void FillByLogin(string name, string password)
		{
			dtAccount.FillByLogin(name, password);
		}
		
		public static void Update(DataSet ds)
		{
			AccountDataSet tds = new AccountDataSet(ds);
			tds.Update();
		}


		public void Update()
		{
			// The connection is opened here and closed in finally whether the save commits or
			// fails.
			IDbConnection conn		= DatabaseHelper.GetConnection();
			conn.Open();

			IDbTransaction trans	= conn.BeginTransaction();
			try
			{
				dtAccount.FullUpdate(conn, trans);
				trans.Commit();
			}
			catch( Exception ex )
			{
				// A failure in FullUpdate undoes its writes before the exception goes on to the
				// caller.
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
