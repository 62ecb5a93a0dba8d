/*
 * Typed DataSet around a single CategoryEntity table bound to one account id. Both Fill overloads
 * hand that id to the entity, the second with a category id too, and Update writes it into the
 * account_guid of new and changed rows before a transactional save. The static Update wraps the
 * "CATEGORY" table of another DataSet.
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
	public class CategoryDataSet : DataSet
	{
		private CategoryEntity dtCategory;
		internal string AccountId = "";

		private CategoryDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public CategoryDataSet(string accountId)
		{
			AccountId = accountId;
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "CategoryDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/CategoryDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtCategory = new CategoryEntity();
			Tables.Add(dtCategory);
		}

		private void AddTables(DataSet ds)
		{
			dtCategory = new CategoryEntity(ds.Tables["CATEGORY"]);
			Tables.Add(dtCategory);
		}

		private void SetConstraints()
		{
		}

		public void Fill()
		{
			dtCategory.Fill(AccountId);
		}

		public void Fill(string categoryId)
		{
			dtCategory.Fill(AccountId, categoryId);
		}

		public static void Update(string accountId, DataSet ds)
		{
			CategoryDataSet tds = new CategoryDataSet(ds);
			// Set after construction because the private constructor takes no id; left as "", rows
			// would be saved with a null account.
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

				dtCategory.FullUpdate(conn, trans);
				trans.Commit();
			}
			catch( Exception ex )
			{
				// Rolls back every write of this save, then passes the exception on; the finally
				// still closes the connection.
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
