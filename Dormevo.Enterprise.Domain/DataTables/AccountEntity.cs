/*
 * Account table read and written through named stored procedures. Each of the three Fill variants
 * selects with a different mix of id, name and password, loads the rows, then applies column rules
 * to the result. The static Insert, Update and Delete methods each run a single direct command
 * outside any data set, using the PersistableEntity helpers. The overridden properties supply the
 * procedure names that the inherited DoInserts, DoUpdates and DoDeletes look up.
 */
using System;
using System.Data;
using System.Collections;
using System.ComponentModel;
using Dormevo.Enterprise.Domain.Framework;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// Represents the strongly named DataTable class.
    ///</summary>
    [DesignerCategoryAttribute("code")]
    public class AccountEntity: PersistableEntity
    {
        #region Declarations
        
        /// <summary>
        /// Assigned as TableName in InitClass.
        /// </summary>
        internal const string TABLE_NAME = "Account";
        
        #endregion
        
        #region Constructors
        
        /// <summary>
        /// this() runs first so TableName is set, then the columns and rows of dt are copied;
        /// SetConstraints is not applied on this path, so the copied columns carry no unique or
        /// not-null rules.
        /// </summary>
        internal AccountEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }
        
        internal AccountEntity() : base()
        {
            this.InitClass();
        }
        
        #endregion
        
        #region Data Management
        
        #region Private methods
        private void InitClass()
        {
            this.TableName = AccountEntity.TABLE_NAME;
        }
        #endregion
        #region Fill
        
        /// <summary>
        /// Every parameter name must exist on the procedure or SetParameterValue throws
        /// RequiredParameterMissingException; after loading, SetConstraints throws if the result
        /// lacks account_guid or name or breaks their rules.
        /// </summary>
        internal void Fill(string accountId, string name, string password)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountSelect);
            IDbCommand command = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(command, "@account_guid", accountId);
            PersistableEntity.SetParameterValue(command, "@name", name);
            PersistableEntity.SetParameterValue(command, "@password", password);

            this.FillDataTable(command);
            this.SetConstraints();
        }

        /// <summary>
        /// Same sequence as Fill, selecting by account id and password only.
        /// </summary>
        internal void FillByAccountId(string accountId, string password)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountSelectById);
            IDbCommand command = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(command, "@account_guid", accountId);
            PersistableEntity.SetParameterValue(command, "@password", password);

            this.FillDataTable(command);
            this.SetConstraints();
        }

        /// <summary>
        /// Same sequence as Fill, selecting by name and password only.
        /// </summary>
        internal void FillByLogin(string name, string password)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountSelectByLogin);
            IDbCommand command = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(command, "@name", name);
            PersistableEntity.SetParameterValue(command, "@password", password);
            this.FillDataTable(command);
            this.SetConstraints();
        }


        public static void Insert(string account_guid, Hashtable values)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountInsert);
                
            IDbCommand command = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(command, "@account_guid", account_guid);
                
            PersistableEntity.ExecuteCommand(command, values);
        }

        
        /// <summary>
        /// The id and time stamp go to the Original_ parameters and the new values come from the
        /// Hashtable; a result of zero rows affected raises DBConcurrencyException from
        /// ExecuteNonQuery.
        /// </summary>
        public static void Update(string account_guid, string time_stamp, Hashtable values)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountUpdate);
                
            IDbCommand command = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(command, "@Original_account_guid", account_guid);
            PersistableEntity.SetParameterValue(command, "@Original_time_stamp", time_stamp);
                
            PersistableEntity.ExecuteCommand(command, values);
        }
        #endregion

        #region Delete
        
        /// <summary>
        /// Runs directly on its own connection rather than in a transaction; zero rows affected
        /// raises DBConcurrencyException.
        /// </summary>
        public static void Delete(string account_guid, string time_stamp)
        {
        StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountDelete);
            
        IDbCommand command = sp.GetDirectQueryCommand();
        PersistableEntity.SetParameterValue(command, "@Original_account_guid", account_guid);
        PersistableEntity.SetParameterValue(command, "@Original_time_stamp", time_stamp);
            
        PersistableEntity.ExecuteNonQuery(command);
        }

        #endregion
        #endregion
        
        #region Constraints
        
        /// <summary>
        /// Checks only account_guid and name; it runs after the rows are loaded, so the existing
        /// data must already satisfy each rule.
        /// </summary>
        private void SetConstraints()
        {
            this.SetAccount_guidConstraints();
            this.SetnameConstraints();
            
        }
        
        /// <summary>
        /// Unique true fails if the loaded rows hold duplicate ids, and the type must be String
        /// exactly. The "must exist" exception thrown inside the try is caught and wrapped again,
        /// so callers see "Error setting up constraints" with the first message as the inner
        /// exception.
        /// </summary>
        private void SetAccount_guidConstraints()
        {
            try{
                if(this.Columns.Contains("account_guid"))
                {
                    DataColumn dc = this.Columns["account_guid"];
                    this.ConstraintUnique(dc, true);
                    this.ConstraintNullable(dc, false);
                    this.ConstraintDataType(dc, typeof(System.String));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column account_guid. This column must exist");
                }
            }
            catch(Exception exc)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: account_guid", exc);
            }
        }
        
        /// <summary>
        /// Requires a non-null String name but no uniqueness, so two rows in this table may share a
        /// name.
        /// </summary>
        private void SetnameConstraints()
        {
            try{
                if(this.Columns.Contains("name"))
                {
                    DataColumn dc = this.Columns["name"];
                    this.ConstraintNullable(dc, false);
                    this.ConstraintDataType(dc, typeof(System.String));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column name. This column must exist");
                }
            }
            catch(Exception exc)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: name", exc);
            }
        }
        #endregion

        #region Framework Overrides

        /// <summary>
        /// Read by GetInsertCommand, GetUpdateCommand and GetDeleteCommand in PersistableEntity.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AccountInsert ;}
        }

        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AccountUpdate ;}
        }

        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AccountDelete ;}
        }
        #endregion
    }
}
