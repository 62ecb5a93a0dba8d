using System;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Dormevo.Enterprise.Domain.Common;

namespace Dormevo.Enterprise.Domain.Framework
{
	/// <summary>
	/// The one place that knows the data provider: SQL Server through SqlClient, on the connection
	/// string from ConfigValues.
	/// </summary>
	internal class DatabaseHelper
	{
		private DatabaseHelper()
		{
		}

		internal static IDbConnection GetConnection()
		{
			return new SqlConnection(ConfigValues.GetConnectionString());
		}

		/// <summary>
		/// A stored-procedure command with no connection; callers set its name and connection.
		/// </summary>
		internal static IDbCommand GetCommand()
		{
			SqlCommand command = new SqlCommand();
			command.CommandType = CommandType.StoredProcedure;
			return command;
		}

		internal static IDataReader ExecuteReader(IDbCommand command)
		{
			return command.ExecuteReader();
		}

		internal static int ExecuteNonQuery(IDbCommand command)
		{
			return command.ExecuteNonQuery();
		}

		internal static IDbDataAdapter GetDataAdapter()
		{
			return new SqlDataAdapter();
		}

		internal static void SetConnections(IDbDataAdapter da, IDbConnection conn)
		{
			foreach (IDbCommand command in Commands(da))
			{
				command.Connection = conn;
			}
		}

		internal static void SetTransaction(IDbDataAdapter da, IDbTransaction trans)
		{
			foreach (IDbCommand command in Commands(da))
			{
				command.Transaction = trans;
			}
		}

		/// <summary>
		/// The adapter's commands that are set.
		/// </summary>
		private static IDbCommand[] Commands(IDbDataAdapter da)
		{
			return Array.FindAll(new IDbCommand[] { da.SelectCommand, da.InsertCommand, da.UpdateCommand, da.DeleteCommand }, command => command != null);
		}

		/// <summary>
		/// Sends the table's pending changes; a null table (GetChanges found none) is nothing to do.
		/// A command that affects no row throws DBConcurrencyException.
		/// </summary>
		internal static void Update(IDbDataAdapter da, DataTable table)
		{
			if (table == null)
			{
				return;
			}
			((DbDataAdapter)da).Update(table);
		}

		/// <summary>
		/// The adapter opens and closes the connection itself when it is closed.
		/// </summary>
		internal static void Fill(IDbDataAdapter da, DataTable table)
		{
			((DbDataAdapter)da).Fill(table);
		}
	}
}
