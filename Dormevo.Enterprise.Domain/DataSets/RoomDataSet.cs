/*
 * Typed DataSet around a single RoomEntity table scoped to one account id. Fill hands that id to
 * the entity, with a room id in the second overload. Update stamps the id onto the account_guid of
 * added and modified rows, then saves through FullUpdate in one transaction. The static Update
 * wraps the "ROOM" table of another DataSet.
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
	public class RoomDataSet : DataSet
	{
		private RoomEntity dtRoom;
		/// <summary>
		/// Stays "" unless set; an empty id is saved as null.
		/// </summary>
		internal string AccountId = "";

		private RoomDataSet(DataSet ds)
		{
			InitClass();
			AddTables(ds);

			SetConstraints();
		}

		public RoomDataSet(string accountId)
		{
			AccountId = accountId;
			InitClass();
			AddTables();

			SetConstraints();
		}

		private void InitClass()
		{
			DataSetName				= "RoomDataSet";
			Prefix					= "";
			Namespace				=  "http://tempuri.org/RoomDataSet.xsd";
			Locale					= new System.Globalization.CultureInfo("en-US");
			CaseSensitive			= false;
			EnforceConstraints		= true;
		}

		private void AddTables()
		{
			dtRoom = new RoomEntity();
			Tables.Add(dtRoom);
		}

		private void AddTables(DataSet ds)
		{
			dtRoom = new RoomEntity(ds.Tables["ROOM"]);
			Tables.Add(dtRoom);
		}

		private void SetConstraints()
		{
		}

		public void Fill()
		{
			dtRoom.Fill(AccountId);
		}
	
		public void Fill(string roomId)
		{
			dtRoom.Fill(AccountId, roomId);
		}

		public static void Update(string accountId, DataSet ds)
		{
			RoomDataSet tds = new RoomDataSet(ds);
			// Assigned before Update, which copies this id into the rows.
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

				dtRoom.FullUpdate(conn, trans);
				trans.Commit();
			}
			catch( Exception ex )
			{
				// Undoes the whole save, then rethrows; the connection still closes in finally.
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
