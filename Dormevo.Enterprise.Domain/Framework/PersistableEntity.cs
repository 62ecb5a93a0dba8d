/*
 * Base DataTable for entities saved through stored procedures. Each subclass names its insert,
 * update and delete procedures, and this class builds adapter commands from them. DoInserts,
 * DoUpdates and DoDeletes each send only the rows in one row state over a connection and
 * transaction the caller provides, so the caller picks the order across tables. The static helpers
 * set parameters by name and run direct commands, treating zero affected rows as a concurrency
 * failure. The constraint helpers apply or check DataColumn rules and wrap any failure in
 * ColumnConstraintsViolatedException.
 */
using System;
using Dormevo.Enterprise.Domain.Framework;
using System.ComponentModel;
using System.Data;
using System.Collections;

namespace Dormevo.Enterprise.Domain.Framework
{
    [DesignerCategoryAttribute("code")]
    public abstract class PersistableEntity : System.Data.DataTable
    {
        #region Persistence Abstract

        /// <summary>
        /// Names looked up in StoredProcedureFactory by the three Get*Command methods.
        /// </summary>
        protected abstract StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName{get;}
        protected abstract StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName{get;}
        protected abstract StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName{get;}


        #endregion

        #region Persistence Dynamic

        /// <summary>
        /// Puts all three commands on one adapter and passes the whole table, so added, modified
        /// and deleted rows go in a single call instead of being ordered by state as the Do*
        /// methods allow.
        /// </summary>
        internal void FullUpdate(IDbConnection conn, IDbTransaction trans)
        {
            IDbDataAdapter da = DatabaseHelper.GetDataAdapter();
            da.InsertCommand = this.GetInsertCommand(true);
            da.UpdateCommand = this.GetUpdateCommand(true);
            da.DeleteCommand = this.GetDeleteCommand(true);
                
            DatabaseHelper.SetConnections(da, conn);
            DatabaseHelper.SetTransaction(da, trans);
            DatabaseHelper.Update(da, this);
        }

        /// <summary>
        /// GetChanges(Modified) returns a copy holding only modified rows, or null if there are
        /// none; writing the copy leaves this table's own row states unchanged. Virtual, so a
        /// subclass may replace it.
        /// </summary>
        internal virtual void DoUpdates(IDbConnection conn, IDbTransaction trans)
        {
            IDbDataAdapter da = DatabaseHelper.GetDataAdapter();

            //don't specify insert or delete since we are restricting only to specifically named operations
            da.UpdateCommand = this.GetUpdateCommand(true);
           
            DataTable changes = this.GetChanges(DataRowState.Modified);
            // get changed records only
            DatabaseHelper.SetConnections(da, conn); 
            DatabaseHelper.SetTransaction(da, trans);
            DatabaseHelper.Update(da, changes);
        }

        /// <summary>
        /// Same pattern as DoUpdates for rows in Added state.
        /// </summary>
        internal void DoInserts(IDbConnection conn, IDbTransaction trans)
        {
            IDbDataAdapter da = DatabaseHelper.GetDataAdapter();
            
            //don't specify update or delete since we are restricting only to specifically named operations
            da.InsertCommand = this.GetInsertCommand(true);
            
            DataTable changes = this.GetChanges(DataRowState.Added);
            // get changed records only
            DatabaseHelper.SetConnections(da, conn);
            DatabaseHelper.SetTransaction(da, trans); 
            DatabaseHelper.Update(da, changes);
        }

        /// <summary>
        /// Same pattern for Deleted rows; in the copy these rows keep only their original values.
        /// </summary>
        internal void DoDeletes(IDbConnection conn, IDbTransaction trans)
        {
            IDbDataAdapter da = DatabaseHelper.GetDataAdapter();
            
            //don't specify insert or update since we are restricting only to specifically named operations
            da.DeleteCommand = this.GetDeleteCommand(true);
            
            DataTable changes = this.GetChanges(DataRowState.Deleted);
            // get changed records only
            DatabaseHelper.SetConnections(da, conn); 
            DatabaseHelper.SetTransaction(da, trans);
            DatabaseHelper.Update(da, changes);
        }
       
        /// <summary>
        /// dataSetCommand true gives the adapter form from GetDataSetCommand, and false the direct
        /// form used by static helpers; every caller in this class passes true.
        /// </summary>
        protected IDbCommand GetInsertCommand(bool dataSetCommand)
        {
            IDbCommand command = null;
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(this.InsertStoredProcedureName);
            if (dataSetCommand == true)
            {
                command = sp.GetDataSetCommand();
            }
            else
            {
                command = sp.GetDirectQueryCommand();
            }
            return command;
        }
        protected virtual IDbCommand GetUpdateCommand(bool dataSetCommand)
        {
            IDbCommand command = null; 

            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(this.UpdateStoredProcedureName);

            if (dataSetCommand == true)
            {
                command = sp.GetDataSetCommand();
            }
            else
            {
                command = sp.GetDirectQueryCommand();
            }
            return command;
        }
        protected IDbCommand GetDeleteCommand(bool dataSetCommand)
        {
            IDbCommand command = null;
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(this.DeleteStoredProcedureName);

            if (dataSetCommand == true)
            {
                command = sp.GetDataSetCommand();
            }
            else
            {
                command = sp.GetDirectQueryCommand();
            }
            return command;
        }

        #endregion
        

        #region Inner Methods

        #region Persistence

        /// <summary>
        /// Each Hashtable key is used as a parameter name; a key missing from the command throws
        /// before anything runs, and since each parameter is set on its own, the iteration order
        /// does not matter.
        /// </summary>
        protected static void ExecuteCommand(IDbCommand command, Hashtable parameterValues)
        {
            foreach(string key in parameterValues.Keys)
            {
                PersistableEntity.SetParameterValue(command, key, parameterValues[key]);
            }
            // Open connection, execute command and close connection
            PersistableEntity.ExecuteNonQuery(command);
        }

        /// <summary>
        /// With no connection on the command it opens one and closes it in finally; otherwise it
        /// uses the given connection as is, neither opening nor closing it.
        /// </summary>
        protected static void ExecuteNonQuery(IDbCommand command)
        {   
            // Open connection, execute command and close connection
            
            if(command.Connection == null)
            {
                command.Connection = DatabaseHelper.GetConnection();
                command.Connection.Open();
                
                try
                {
                    int rowsAffected = DatabaseHelper.ExecuteNonQuery(command);        
                    // Only exactly zero is rejected, using the command text as the message; any
                    // other count, negative included, passes.
                    if (rowsAffected == 0)
                    {
                        throw new DBConcurrencyException(command.CommandText);
                    }
                }
                catch (Exception exc)
                {
                   throw exc;
                }
                finally
                {
                   command.Connection.Close();
                }
            }
            else
            {
                int rowsAffected = DatabaseHelper.ExecuteNonQuery(command);
                    
                if (rowsAffected == 0)
                {
                    throw new DBConcurrencyException(command.CommandText);
                }
            }
        }

        /// <summary>
        /// A new connection is attached to the select command without being opened here, and the
        /// rows are loaded into this table through DatabaseHelper.Fill.
        /// </summary>
        protected void FillDataTable(IDbCommand selectCommand)
        {
            IDbDataAdapter da = DatabaseHelper.GetDataAdapter();
            da.SelectCommand = selectCommand;
            DatabaseHelper.SetConnections(da, DatabaseHelper.GetConnection());
            DatabaseHelper.Fill(da, this);
        }

        #endregion

        #region Constraints

        /// <summary>
        /// DataColumn setters can throw when existing rows break the new rule, for example Unique
        /// true with two equal values; each helper rethrows with the column name and the requested
        /// value, keeping the original as inner exception.
        /// </summary>
        protected void ConstraintUnique(System.Data.DataColumn dc, bool unique)
        {
            try
            {
                dc.Unique = unique;
            }
            catch(Exception exc)
            {
                throw new ColumnConstraintsViolatedException(dc.ColumnName + " value " + unique.ToString() + " - unique constraint failed.", exc);
            }
        }

        /// <summary>
        /// Setting AllowDBNull false throws when a row already holds null in this column.
        /// </summary>
        protected void ConstraintNullable(System.Data.DataColumn dc, bool nullable)
        {
            try
            {
                dc.AllowDBNull = nullable;
            }
            catch(Exception exc)
            {
                throw new ColumnConstraintsViolatedException(dc.ColumnName + " value " + nullable.ToString() + " - nullable constraint failed.", exc);
            }
        }

        /// <summary>
        /// Setting MaxLength throws when a stored string is longer than the new limit.
        /// </summary>
        protected void ConstraintMaxLength(System.Data.DataColumn dc, int maxLength)
        {
            try
            {
                dc.MaxLength = maxLength;
            }
            catch(Exception exc)
            {
                throw new ColumnConstraintsViolatedException(dc.ColumnName + " value " + maxLength.ToString() + " - max length constraint failed.", exc);
            }
        }

        protected void ConstraintReadOnly(System.Data.DataColumn dc, bool readOnly)
        {
            try
            {
                dc.ReadOnly = readOnly;
            }
            catch(Exception exc)
            {
                throw new ColumnConstraintsViolatedException(dc.ColumnName + " value " + readOnly.ToString() + " - read only constraint failed.", exc);
            }
        }

        protected void ConstraintDefaultValue(System.Data.DataColumn dc, object defaultValue)
        {
            try
            {
                dc.DefaultValue = defaultValue;
            }
            catch(Exception exc)
            {
                throw new ColumnConstraintsViolatedException(dc.ColumnName + " value " + Convert.ToString(defaultValue) + " - default value setup failed.", exc);
            }
        }

        protected void ConstraintDataType(System.Data.DataColumn dc, Type dataType)
        {
            ConstraintDataType(dc, dataType, null);
        }
        /// <summary>
        /// Checks only and never changes the type: it passes if DataType equals dataType or
        /// auxDataType. The two-argument overload passes null as aux, so it needs an exact match;
        /// an Int64 column checked against Int32 fails, and the message names only dataType.
        /// </summary>
        protected void ConstraintDataType(System.Data.DataColumn dc, Type dataType, Type auxDataType)
        {
            if (dc.DataType != dataType)
            {
                if (dc.DataType != auxDataType)
                {
                    throw new ColumnConstraintsViolatedException(dc.ColumnName + " value " + dataType.ToString() + " - data type constraint failed.");
                }
            }
        }

        #endregion

        #region Data Import

        /// <summary>
        /// Copies only each column's name, type and expression, not its keys, uniqueness,
        /// nullability or length. ImportRow keeps every row's state and its original and current
        /// values, so rows that were Added, Modified or Deleted in dt keep those states here and
        /// the Do* methods can still select them.
        /// </summary>
        protected void ImportDataTable(DataTable dt)
        {
            foreach(DataColumn dc in dt.Columns)
            {
                this.Columns.Add(dc.ColumnName, dc.DataType, dc.Expression);
            }
            foreach(DataRow dr in dt.Rows)
            {
                this.ImportRow(dr);
            }
        }
        #endregion


        #region Common Functions

        /// <summary>
        /// A missing parameter ends as RequiredParameterMissingException whether the lookup returns
        /// null or throws, and a failed cast takes the same path. The exception thrown for null is
        /// caught and wrapped again, so its message appears on both the outer and the inner
        /// exception.
        /// </summary>
        protected static void SetParameterValue(IDbCommand command, string paramName, Object inValue)
        {
            try
            {
                IDbDataParameter  param = (IDbDataParameter )command.Parameters[paramName];
                if ( param != null ) 
                {
                    param.Value = inValue;
                } 
                else
                {
                    throw new RequiredParameterMissingException("Parameter: " + paramName + " is missing from stored procedure: " + command.CommandText);
                }
            }
            catch(Exception exc)
            {
                throw new RequiredParameterMissingException("Parameter: " + paramName + " is missing from stored procedure: " + command.CommandText, exc);
            }
        }
        #endregion
        #endregion
    }
}
