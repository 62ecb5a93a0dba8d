/*
 * Typed DataSet around a single AppearanceEntity table tied to one account id. Fill passes that id
 * to the entity, and Update stamps it onto the account_guid of every added or modified row before
 * saving inside one transaction. The public constructor takes the id; the static Update wraps the
 * "APPEARANCE" table of another DataSet and sets the id afterwards.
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
	public class AppearanceDataSet : DataSet
	{
		private AppearanceEntity dtAppearance;
		/// <summary>
		/// Starts empty and the private constructor leaves it so; an empty id is saved as null.
		/// </summary>
		internal string AccountId = "";

		private AppearanceDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public AppearanceDataSet(string accountId)
		{
			AccountId = accountId;
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "AppearanceDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/AppearanceDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtAppearance = new AppearanceEntity();
			Tables.Add(dtAppearance);
		}

		private void AddTables(DataSet ds)
		{
			dtAppearance = new AppearanceEntity(ds.Tables["APPEARANCE"]);
			Tables.Add(dtAppearance);
		}

		private void SetConstraints()
		{
		}

		public void Fill()
		{
			dtAppearance.Fill(AccountId);
		}
	
		public void Fill(string appearanceId)
		{
			dtAppearance.Fill(AccountId, appearanceId);
		}

		public static void Update(string accountId, DataSet ds)
		{
			AppearanceDataSet tds = new AppearanceDataSet(ds);
			// Must be set before Update, since Update copies this id into the rows.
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

				// Runs after the rows carry the account id, on the same connection and
				// transaction.
				dtAppearance.FullUpdate(conn, trans);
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
