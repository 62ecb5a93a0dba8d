/*
 * Typed DataSet around a single ProviderEntity table scoped to one account id. The id given at
 * construction goes to each Fill, and Update stamps it onto added or modified rows before
 * FullUpdate runs in one transaction. The static Update wraps the "PROVIDER" table of a caller's
 * DataSet, sets the id, then saves.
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
	public class ProviderDataSet : DataSet
	{
		private ProviderEntity dtProvider;
		/// <summary>
		/// Written into account_guid on save; "" becomes null.
		/// </summary>
		internal string AccountId = "";

		private ProviderDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public ProviderDataSet(string accountId)
		{
			AccountId = accountId;
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "ProviderDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/ProviderDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtProvider = new ProviderEntity();
			Tables.Add(dtProvider);
		}

		private void AddTables(DataSet ds)
		{
			// Found by name; a DataSet with no "PROVIDER" table gives null here.
			dtProvider = new ProviderEntity(ds.Tables["PROVIDER"]);
			Tables.Add(dtProvider);
		}

		private void SetConstraints()
		{
		}

		public void Fill()
		{
			dtProvider.Fill(AccountId);
		}

		public void Fill(string providerId)
		{
			dtProvider.Fill(AccountId, providerId);
		}

		public static void Update(string accountId, DataSet ds)
		{
			ProviderDataSet tds = new ProviderDataSet(ds);
			tds.AccountId = accountId;
			tds.Update();
		}


		public void Update()
		{
			IDbConnection conn		= DatabaseHelper.GetConnection();
			conn.Open();

			// One transaction spans the whole FullUpdate, so its writes commit together or are
			// rolled back together.
			IDbTransaction trans	= conn.BeginTransaction();
			try
			{
				// WS-A METHOD. USE AccountId property instead of passed into udpate
				DataUtils.UpdateAccountInfo(this.AccountId, this);

				dtProvider.FullUpdate(conn, trans);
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
