/*
 * Builds ADO.NET SqlParameter lists for a named stored procedure by asking the database, through a
 * lookup procedure, for that procedure's parameter schema. GetDataSetParameterCollection and
 * GetDirectQueryParameterCollection each open a connection, read one row per parameter and pass
 * the reader to BuildParameterCollection. BuildParameterCollection puts a return-value parameter
 * first and turns each row into a parameter through BuildParameter. The flag they pass chooses
 * between DataRow-bound input parameters, which have a source column and row version set, and
 * parameters whose direction comes from the schema's mode column. All construction runs through
 * chained Parameter overloads that end in one SqlParameter constructor call, with
 * GetParameterDataType and GetSqlType translating type names between schema text, ParameterType
 * and SqlDbType.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using Dormevo.Enterprise.Domain.Framework;

namespace Dormevo.Enterprise.Domain.Framework
{
	/// <summary>
	/// This class should never be called from the client. This class does not apply any security so that from the application layer all security could be applied
	/// </summary>
	internal class ParameterHelper
	{
		#region " Enumerations "
		/// <summary>
		/// Provider-neutral type codes. GetParameterDataType maps schema type names onto them and
		/// GetSqlType maps them back to SqlDbType, so a new member needs a case in both or it
		/// throws.
		/// </summary>
		internal enum ParameterType
		{
			Integer = 0,
			VarChar = 1,
			NVarChar = 2,
			Text = 3,
			Float = 4,
			Boolean = 5,
			DateTime = 6,
			Timestamp = 7,
			Char = 8,
			NText = 9
		}

		#endregion

		#region " Private Members "
		/// <summary>
		/// Marks a parameter that carries a row's original value. BuildParameter strips this prefix
		/// to find the source column, and ParameterInputDataRowOriginal adds it back to the
		/// parameter name.
		/// </summary>
		private const string ORIGINAL_PREFIX = "Original_";
		private const string PARAMETER_DECLARATION = "@";
		private const string RETURN_VALUE_NAME = "@RETURN_VALUE";
		/// <summary>
		/// Lookup procedure queried for parameter metadata. Its result set must contain the four
		/// column names below, because BuildParameterCollection reads each of them by name.
		/// </summary>
		private const string GET_PARAMS_STORED_PROCEDURE = "[gb_SelectStoredProcedureParameters]";
		private const string STORED_PROCEDURE_NAME_PARAMETER = "stored_procedure_name";
		private const string COLUMN_NAME_DATA_TYPE = "DATA_TYPE";
		private const string COLUMN_NAME_PARAM_NAME = "PARAMETER_NAME";
		private const string COLUMN_NAME_DATA_LENGTH = "CHARACTER_MAXIMUM_LENGTH";
		private const string COLUMN_NAME_PARAM_MODE = "PARAMETER_MODE";
		private const string PARAM_MODE_IN = "IN";
		private const string PARAM_MODE_OUT = "OUT";
		private const string PARAM_MODE_INOUT = "INOUT";

		//singleton
		private static ParameterHelper _instance = null;
		private ParameterHelper()
		{
		}
		/// <summary>
		/// Creates the single instance on the first call and returns that same object on every
		/// later call. The class has no instance fields, so nothing is carried between calls.
		/// </summary>
		internal static ParameterHelper GetInstance()
		{
			if (_instance == null)
			{
				_instance = new ParameterHelper();
			}

			return _instance;
		}
		#endregion

		#region " Internal Methods For Collection Generation "
		/// <summary>
		/// Returns the return-value parameter followed by one nullable input parameter per schema
		/// row, each bound to a DataRow column by name and row version. The connection is opened
		/// before the try block, so a failed Open leaves nothing to close. Otherwise the list is
		/// built while the reader and connection are open, and the reader is closed before the
		/// connection.
		/// </summary>
		internal ArrayList GetDataSetParameterCollection(string storedProcedureName)
		{
			ArrayList parameters = null;
			IDbConnection conn = DatabaseHelper.GetConnection();
			conn.Open();
			IDataReader dr = null;

            try
            {
                dr = GetParametersDataReader(conn, storedProcedureName);
                parameters = BuildParameterCollection(dr, true);
            }
            catch (Exception eX)
            {
                throw eX;
            }
            finally
            {
                if (dr != null)
                {
                    dr.Close();
                }
                conn.Close();
            }

			return parameters;
		}

		/// <summary>
		/// Runs the same lookup as GetDataSetParameterCollection, but each parameter takes its
		/// direction from the schema's mode column and has no source column and no value.
		/// </summary>
		internal ArrayList GetDirectQueryParameterCollection(string storedProcedureName)
		{
			ArrayList parameters = null;
			IDbConnection conn = DatabaseHelper.GetConnection();
			conn.Open();
			IDataReader dr = null;

            try
            {
                dr = GetParametersDataReader(conn, storedProcedureName);
                parameters = BuildParameterCollection(dr, false);
            }
            catch (Exception eX)
            {
                throw eX;
            }
            finally
            {
                if (dr != null)
                {
                    dr.Close();
                }
                conn.Close();
            }

			return parameters;
		}

		/// <summary>
		/// The return-value parameter always comes first, so a procedure with no parameters still
		/// yields a one-item list, and schema rows begin at index 1.
		/// </summary>
		private ArrayList BuildParameterCollection(IDataReader dr, bool dataTableParameter)
		{
			//our list
			ArrayList parameters = new ArrayList();
			//first just insert the return value paramater
			parameters.Add(ParameterReturnValue());
			//loop through the results and build
			while (dr.Read())
			{
				//local variables we need to build the parameters
				int size = 0;
				// Every leading '@' is trimmed from the name below because the Parameter overload
				// used on the direct-query path adds one, and the DataRow builders add their own.
				// For example, '@RoomId' becomes 'RoomId' and ends as '@RoomId' rather than
				// '@@RoomId'.
				string paramName = dr[COLUMN_NAME_PARAM_NAME].ToString();
				string dataType = dr[COLUMN_NAME_DATA_TYPE].ToString();
				string paramMode = dr[COLUMN_NAME_PARAM_MODE].ToString();
				//some parameters need the @ sign trimmed off their names
				paramName = paramName.TrimStart(PARAMETER_DECLARATION.ToCharArray());

				//get the type
				ParameterType paramType = GetParameterDataType(dataType);

				// Fixed-width types get their size from GetTypeSize; for example, int gives 4.
				// Every other type takes the schema's maximum-length column, such as 50 when that
				// column holds 50.
				if(paramType == ParameterType.Boolean
					|| paramType == ParameterType.DateTime
					|| paramType == ParameterType.Float
					|| paramType == ParameterType.Integer
					|| paramType == ParameterType.Timestamp)
				{
					size = this.GetTypeSize(paramType);
				}
				else 
				{
					// This unboxing cast needs the column to hold an int. A DBNull in that column
					// throws InvalidCastException.
					size = (int)dr[COLUMN_NAME_DATA_LENGTH];
				}
				

				//add the paramater to the params
				parameters.Add(BuildParameter(paramName,
					paramType,
					size,
					paramMode,
					dataTableParameter));
			}
			//return our new list
			return parameters;
		}

		/// <summary>
		/// On the DataRow path the mode column is ignored and every parameter is a nullable input.
		/// Otherwise the mode selects Input, InputOutput or Output, each with no value. A mode that
		/// matches none of IN, INOUT or OUT leaves the result null, and the caller adds that null
		/// to the list unchanged.
		/// </summary>
		private IDbDataParameter BuildParameter(string parameterName, 
			ParameterType paramType, 
			int parameterSize, 
			string parameterMode,
			bool dataTableParameter)
		{
			IDbDataParameter returnParam = null;
			if (dataTableParameter)
			{
				// Example: 'Original_RoomId' is cut to 'RoomId' and then rebuilt as
				// '@Original_RoomId', with source column RoomId and DataRowVersion.Original.
				if (parameterName.StartsWith(ORIGINAL_PREFIX))
				{
					parameterName = parameterName.Remove(0, ORIGINAL_PREFIX.Length);
					returnParam = ParameterInputDataRowOriginal(parameterName, paramType, parameterSize, true);
				}
				else
				{
					returnParam = ParameterInputDataRowCurrent(parameterName, paramType, parameterSize, true);
				}
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(parameterMode, PARAM_MODE_IN, true))
			{
				returnParam = ParameterInput(parameterName, paramType, parameterSize, null);
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(parameterMode, PARAM_MODE_INOUT, true))
			{
				returnParam = ParameterInputOutput(parameterName, paramType, parameterSize, null);
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(parameterMode, PARAM_MODE_OUT, true))
			{
				returnParam = ParameterOutput(parameterName, paramType, parameterSize, null);
			}

			return returnParam;
		}

		#endregion

		#region " Database Interaction "

		private IDataReader GetParametersDataReader(IDbConnection conn, string storedProcedureName)
		{
			//get out stored procedure command stuff
			IDbCommand command = DatabaseHelper.GetCommand();
			command.CommandText = GET_PARAMS_STORED_PROCEDURE;
			command.CommandType = CommandType.StoredProcedure;
			command.Parameters.Add(ParameterInput(STORED_PROCEDURE_NAME_PARAMETER, 
				ParameterType.Char, 
				500, 
				storedProcedureName));
			command.Connection = conn;
			//execute it
			return DatabaseHelper.ExecuteReader(command);
		}
		#endregion

		#region " Private Methods "
		/// <summary>
		/// Compares the schema type name against SqlDbType member names such as 'Bit', 'Int' or
		/// 'NVarChar' through StringFormat.Compare. Any other type, for example decimal, throws, so
		/// a procedure that uses it cannot get a parameter collection.
		/// </summary>
		private ParameterType GetParameterDataType(string sqlDataType)
		{
			ParameterType paramType;

			if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.Bit.ToString(), true))
			{
				paramType = ParameterType.Boolean;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.Char.ToString(), true))
			{
				paramType = ParameterType.Char;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.DateTime.ToString(), true))
			{
				paramType = ParameterType.DateTime;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.Float.ToString(), true))
			{
				paramType = ParameterType.Float;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.Int.ToString(), true))
			{
				paramType = ParameterType.Integer;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.NVarChar.ToString(), true))
			{
				paramType = ParameterType.NVarChar;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.Text.ToString(), true))
			{
				paramType = ParameterType.Text;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.Timestamp.ToString(), true))
			{
				paramType = ParameterType.Timestamp;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.VarChar.ToString(), true))
			{
				paramType = ParameterType.VarChar;
			}
			else if (Dormevo.Utility.Encryption.StringFormat.Compare(sqlDataType, SqlDbType.NText.ToString(), true))
			{
				paramType = ParameterType.NText;
			}
			else
			{
				throw new Exception("Parameter Type Did Not Get Converted");
			}

			return paramType;
		}

		/// <summary>
		/// These three wrappers differ only in the direction they pass. The 5-argument Parameter
		/// overload they call adds the '@' prefix.
		/// </summary>
		private IDbDataParameter ParameterInput(string paramName,
			ParameterType type,
			int size,
			object inValue)
		{
			return Parameter(paramName, type, size, ParameterDirection.Input, inValue);
		}
		private IDbDataParameter ParameterInputOutput(string paramName,
			ParameterType type,
			int size,
			object inValue)
		{
			return Parameter(paramName, type, size, ParameterDirection.InputOutput, inValue);
		}
		private IDbDataParameter ParameterOutput(string paramName,
			ParameterType type,
			int size,
			object inValue)
		{
			return Parameter(paramName, type, size, ParameterDirection.Output, inValue);
		}
		private IDbDataParameter ParameterReturnValue()
		{
			return Parameter(
				RETURN_VALUE_NAME,
				ParameterType.Integer,
				4,
				ParameterDirection.ReturnValue,
				true,
				String.Empty,
				DataRowVersion.Current,
				null);
		}
		/// <summary>
		/// Builds its own '@' name and calls an overload that adds no prefix, so the '@' appears
		/// only once.
		/// </summary>
		private IDbDataParameter ParameterInputDataRowOriginal(string columnName,
			ParameterType type,
			int size,
			bool isNullable)
		{
			//generate the name
			string paramName = PARAMETER_DECLARATION
				+ ORIGINAL_PREFIX
				+ columnName;
			//set the source column
			string sourceColumn = columnName;

			return Parameter(paramName,						
				type, 
				size, 
				ParameterDirection.Input, 
				isNullable, 
				sourceColumn, 
				DataRowVersion.Original);
		}

		private IDbDataParameter ParameterInputDataRowCurrent(string columnName,
			ParameterType type,
			int size,
			bool isNullable)
		{
			//generate the name
			string paramName = PARAMETER_DECLARATION
				+ columnName;
			//set the source column
			string sourceColumn = columnName;

			return Parameter(paramName,						
				type, 
				size, 
				ParameterDirection.Input, 
				isNullable, 
				sourceColumn, 
				DataRowVersion.Current);
		}

		#endregion

		#region " Database Specific Parameter Construction "
		/// <summary>
		/// Prefixes '@' to the given name and marks the parameter nullable only when no value is
		/// supplied. A null inValue gives isNullable true, and any value gives false. In both cases
		/// the source column is empty and the row version is Current.
		/// </summary>
		private IDbDataParameter Parameter(string paramName,
			ParameterType type,
			int size,
			ParameterDirection parameterDirection,
			object inValue)
		{
			IDbDataParameter returnParam;

			string parameterName = PARAMETER_DECLARATION
				+ paramName;
			string sourceColumn = String.Empty;

			if(inValue != null)
			{
				returnParam = Parameter (parameterName,
					type,
					size,
					parameterDirection,
					false,
					sourceColumn,
					DataRowVersion.Current,
					inValue);
			}
			else
			{
				returnParam = Parameter (parameterName,
					type,
					size,
					parameterDirection,
					true,
					sourceColumn,
					DataRowVersion.Current,
					inValue);
			}


			return returnParam;
		}
		/// <summary>
		/// Fills in precision and scale as 0 and forwards to the ParameterType overload.
		/// </summary>
		private IDbDataParameter Parameter(string parameterName,
			ParameterType type,
			int size,
			ParameterDirection direction,
			bool isNullable,
			string sourceColumn,
			DataRowVersion rowVersion,
			object inValue)
		{
			return Parameter(parameterName, 
				type, 
				size, 
				direction, 
				0, 
				0, 
				isNullable, 
				sourceColumn, 
				rowVersion,
				inValue);
		}
		/// <summary>
		/// Same as the 8-argument overload, with a null value.
		/// </summary>
		private IDbDataParameter Parameter(string parameterName,
			ParameterType type,
			int size,
			ParameterDirection direction,
			bool isNullable,
			string sourceColumn,
			DataRowVersion rowVersion)
		{
			return Parameter(parameterName,
				type, 
				size, 
				direction,
				isNullable, 
				sourceColumn, 
				rowVersion, 
				null);
		}
		/// <summary>
		/// Gives the fixed sizes used for SqlParameter.Size. BuildParameterCollection only asks for
		/// Boolean, DateTime, Float, Integer and Timestamp, which give 1, 8, 8, 4 and 8.
		/// </summary>
		private int GetTypeSize(ParameterType paramType)
		{
			int size;
			switch(paramType)
			{
				case ParameterType.Boolean:
					size = 1;
					break;
				case ParameterType.DateTime:
					size = 8;
					break;
				case ParameterType.Float:
					size = 8;
					break;
				case ParameterType.Integer:
					size = 4;
					break;
				case ParameterType.NVarChar:
					size = 1;
					break;
				case ParameterType.Text:
					size = 16;
					break;
				case ParameterType.VarChar:
					size = 1;
					break;
				case ParameterType.Timestamp:
					size = 8;
					break;
				case ParameterType.Char:
					size = 1;
					break;
				case ParameterType.NText:
					size = 16;
					break;
				default:
					throw new Exception("The parameter type " + paramType.ToString() + " is not currently supoorted");
			}

			return size;
		}
		/// <summary>
		/// Rebuilds a parameter from an existing one's name, SqlDbType, size, direction, precision,
		/// scale, source column, row version and value. It calls the SqlDbType overload, so the
		/// name is not prefixed again. The clone is always marked nullable whatever the source was,
		/// and an argument that is not a SqlParameter makes the cast throw InvalidCastException.
		/// </summary>
		internal IDbDataParameter GetParameterClone(IDbDataParameter paramToClone)
		{
			SqlParameter param = (SqlParameter)paramToClone;

			return Parameter(param.ParameterName, 
				param.SqlDbType, 
				param.Size, 
				param.Direction, 
				param.Precision, 
				param.Scale, 
				true, 
				param.SourceColumn, 
				param.SourceVersion, 
				param.Value);
		}
		/// <summary>
		/// Converts the ParameterType through GetSqlType, which throws for an unmapped value, then
		/// builds the SqlParameter.
		/// </summary>
		private IDbDataParameter Parameter(string parameterName,
			ParameterType type,
			int size,
			ParameterDirection direction,
			byte precision,
			byte scale,
			bool isNullable,
			string sourceColumn,
			DataRowVersion rowVersion,
			object inValue)
		{
			return Parameter(parameterName, 
				GetSqlType(type), 
				size, 
				direction, 
				precision, 
				scale,
				isNullable,
				sourceColumn, 
				rowVersion,
				inValue);
		}
		/// <summary>
		/// Every parameter built in this class is created here. Argument order follows the
		/// SqlParameter constructor, which takes isNullable before precision and scale.
		/// </summary>
		private SqlParameter Parameter(string parameterName,
			SqlDbType type,
			int size,
			ParameterDirection direction,
			byte precision,
			byte scale,
			bool isNullable,
			string sourceColumn,
			DataRowVersion rowVersion,
			object inValue)
		{
			return new SqlParameter(parameterName,
				type,
				size,
				direction,
				isNullable,
				precision,
				scale,
				sourceColumn,
				rowVersion,
				inValue);
		}

		/// <summary>
		/// Reverses GetParameterDataType: each ParameterType maps to the SqlDbType member of the
		/// same name.
		/// </summary>
		private SqlDbType GetSqlType(ParameterType genericType)
		{
			SqlDbType returnType;

			switch(genericType)
			{
				case ParameterType.Boolean:
					returnType = System.Data.SqlDbType.Bit;
					break;
				case ParameterType.DateTime:
					returnType = System.Data.SqlDbType.DateTime;
					break;
				case ParameterType.Float:
					returnType = System.Data.SqlDbType.Float;
					break;
				case ParameterType.Integer:
					returnType = System.Data.SqlDbType.Int;
					break;
				case ParameterType.NVarChar:
					returnType = System.Data.SqlDbType.NVarChar;
					break;
				case ParameterType.Text:
					returnType = System.Data.SqlDbType.Text;
					break;
				case ParameterType.VarChar:
					returnType = System.Data.SqlDbType.VarChar;
					break;
				case ParameterType.Timestamp:
					returnType = System.Data.SqlDbType.Timestamp;
					break;
				case ParameterType.Char:
					returnType = System.Data.SqlDbType.Char;
					break;
				case ParameterType.NText:
					returnType = System.Data.SqlDbType.NText;
					break;
				default:
					throw new Exception("The parameter type " + genericType.ToString() + " is not currently supoorted");
			}

			return returnType;
		}
		#endregion
	}
}
