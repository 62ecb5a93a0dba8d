/*
 * Typed DataSet around a single ResourceEntity table tied to one account id. The id from the
 * constructor is passed to both Fill overloads, and Update stamps it onto new and changed rows
 * before saving through FullUpdate in a single transaction. The static Update wraps the "RESOURCE"
 * table of a caller's DataSet.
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
	public class ResourceDataSet : DataSet
	{
		private ResourceEntity dtResource;
		internal string AccountId = "";

		private ResourceDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public ResourceDataSet(string accountId)
		{
			AccountId = accountId;
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "ResourceDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/ResourceDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtResource = new ResourceEntity();
			Tables.Add(dtResource);
		}

		private void AddTables(DataSet ds)
		{
			// Looked up by name; a DataSet with no "RESOURCE" table gives null here.
			dtResource = new ResourceEntity(ds.Tables["RESOURCE"]);
			Tables.Add(dtResource);
		}

		private void SetConstraints()
		{
		}

		public void Fill()
		{
			dtResource.Fill(AccountId);
		}

		public void Fill(string resourceId)
		{
			dtResource.Fill(AccountId, resourceId);
		}

		public static void Update(string accountId, DataSet ds)
		{
			ResourceDataSet tds = new ResourceDataSet(ds);
			tds.AccountId = accountId;
			tds.Update();

		}

		public void Update()
		{
			// Opened here and closed in finally, whether the transaction commits or rolls back.
			IDbConnection conn		= DatabaseHelper.GetConnection();
			conn.Open();

			IDbTransaction trans	= conn.BeginTransaction();
			try
			{
				// WS-A METHOD. USE AccountId property instead of passed into udpate
				DataUtils.UpdateAccountInfo(this.AccountId, this);

				dtResource.FullUpdate(conn, trans);
				trans.Commit();
			}
			catch( Exception ex )
			{
				// Any failure while stamping or saving undoes the database writes, then the
				// exception is rethrown.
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
