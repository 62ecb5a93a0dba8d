/*
 * Builds commands for one stored procedure from two parameter lists that ParameterHelper supplies
 * once, at construction: a data-set list and a direct-query list. Each request takes a command
 * from DatabaseHelper, sets the procedure name as its text, and adds a GetParameterClone copy of
 * every parameter in the chosen list.
 */
using System; 
using System.Data; 
using System.Data.SqlClient; 
using System.Collections;

namespace Dormevo.Enterprise.Domain.Framework
{
	internal class StoredProcedure
	{
		#region private members
		private string mStoredProcedureName;
		private ArrayList mDataSetParameters;
		private ArrayList mDirectQueryParameters;
		private DateTime mLastAccessed;
		#endregion

		#region constructor
		internal StoredProcedure(string storedProcedureName)
		{
			Initialize(storedProcedureName);
		}
		#endregion

		#region methods
		internal IDbCommand GetDataSetCommand()
		{
			return GetCommand(true);
		}

		internal IDbCommand GetDirectQueryCommand()
		{
			return GetCommand(false);
		}
		#endregion

		#region private methods
		private IDbCommand GetCommand(bool dataSetCommand)
		{
			IDbCommand myCommand = DatabaseHelper.GetCommand();
			myCommand.CommandText = mStoredProcedureName;
			// Clearing first means the command carries only parameters from the chosen list, even
			// if DatabaseHelper returned one that already had some added.
			myCommand.Parameters.Clear();     

			if (dataSetCommand)
			{
				foreach(IDbDataParameter param in mDataSetParameters)
				{
					myCommand.Parameters.Add(ParameterHelper.GetInstance().GetParameterClone(param));
				}
			}
			else
			{
				foreach(IDbDataParameter param in mDirectQueryParameters)
				{
					myCommand.Parameters.Add(ParameterHelper.GetInstance().GetParameterClone(param));
				}
			}

			// Refreshed on every command handout, just as Initialize sets it at construction.
			mLastAccessed = DateTime.Now;
			return myCommand;
		}
		private void Initialize(string storedProcedureName)
		{
			mStoredProcedureName = storedProcedureName;
			mDataSetParameters = ParameterHelper.GetInstance().GetDataSetParameterCollection(storedProcedureName);
			mDirectQueryParameters = ParameterHelper.GetInstance().GetDirectQueryParameterCollection(storedProcedureName);

			mLastAccessed = DateTime.Now;
		}
		#endregion
	}
}
