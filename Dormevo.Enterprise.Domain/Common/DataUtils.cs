/*
 * Stamps one account id onto every added or modified row of each table that has an account_guid
 * column.
 */
using System;
using System.Data;

namespace Dormevo.Enterprise.Domain.Common
{
	internal class DataUtils
	{
		private DataUtils()
		{
		}

        internal static void UpdateAccountInfo(string accountId, DataSet ds)
        {
            // An empty id is written as null, so "" never reaches the column.
            if (accountId == "")
                accountId = null;
            foreach (DataTable dt in ds.Tables)
                if (dt.Columns.Contains("account_guid"))
                    foreach (DataRow dr in dt.Rows)
                        if (dr.RowState == DataRowState.Added || dr.RowState == DataRowState.Modified)
                            dr["account_guid"] = accountId;
        }
	}
}
