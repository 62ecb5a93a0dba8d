/*
 * Typed DataSet around a single RecurrenceEntity table kept under one account id. Each Fill passes
 * that id to the entity, the second also a recurrence id. Update first writes the id into the
 * account_guid of added and modified rows, then saves them through FullUpdate in one transaction.
 * The static Update wraps the "RECURRENCE" table of another DataSet.
 */
using System;
using System.Data;

using Dormevo.Enterprise.Domain.DataTables;
using Dormevo.Enterprise.Domain.Framework;
using Dormevo.Enterprise.Domain.Common;

namespace Dormevo.Enterprise.Domain.DataSets
{
	[Serializable()]
	[System.ComponentModel.DesignerCategoryAttribute("code")]
	public class RecurrenceDataSet : DataSet
	{
		private RecurrenceEntity dtRecurrence;
		internal string AccountId = "";

		private RecurrenceDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public RecurrenceDataSet(string accountId)
		{
			AccountId = accountId;
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "RecurrenceDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/RecurrenceDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtRecurrence = new RecurrenceEntity();
			Tables.Add(dtRecurrence);
		}

		private void AddTables(DataSet ds)
		{
			dtRecurrence = new RecurrenceEntity(ds.Tables["RECURRENCE"]);
			Tables.Add(dtRecurrence);
		}

		private void SetConstraints()
		{
		}

		public void Fill()
		{
			dtRecurrence.Fill(AccountId);
		}

		public void Fill(string recurrenceId)
		{
			dtRecurrence.Fill(AccountId, recurrenceId);
		}

		public static void Update(string accountId, DataSet ds)
		{
			RecurrenceDataSet tds = new RecurrenceDataSet(ds);
			// A set built from another DataSet starts with an empty AccountId, so the id is
			// assigned here before the save.
			tds.AccountId = accountId;
			tds.Update();

		}

		public void Update()
		{
			IDbConnection conn		= DatabaseHelper.GetConnection();
			conn.Open();

			IDbTransaction trans	= conn.BeginTransaction();
			try
			{
				// WS-A METHOD. USE AccountId property instead of passed into udpate
				DataUtils.UpdateAccountInfo(this.AccountId, this);

				// Runs after the rows carry the account id, sharing the open connection and
				// transaction.
				dtRecurrence.FullUpdate(conn, trans);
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
