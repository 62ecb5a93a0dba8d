using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;

namespace Dormevo.Enterprise.Domain.Framework
{
	/// <summary>
	/// Runs any stored procedure by name with the parameters the caller describes.
	/// </summary>
	internal class GenericStoredProcedure
	{
		internal GenericStoredProcedure()
		{
		}

		/// <summary>
		/// Returns every result set of the procedure as a table of the data set.
		/// </summary>
		internal DataSet RunStoredProcedure(string storedProcedure, ArrayList parameters)
		{
			IDbCommand command = DatabaseHelper.GetCommand();
			command.CommandText = storedProcedure;
			foreach (StoredProcedureParameterObject parameter in parameters)
			{
				SqlParameter param = new SqlParameter(parameter.Name, parameter.Type, parameter.Size);
				param.Value = parameter.Value == null ? DBNull.Value : parameter.Value;
				command.Parameters.Add(param);
			}
			IDbDataAdapter da = DatabaseHelper.GetDataAdapter();
			da.SelectCommand = command;
			DatabaseHelper.SetConnections(da, DatabaseHelper.GetConnection());
			DataSet ds = new DataSet();
			da.Fill(ds);
			return ds;
		}
	}
}
