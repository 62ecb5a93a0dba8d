/*
 * Loads account link rows into a DataTable named AccountLink through stored procedures, and names
 * the procedures that save them. Each Fill builds a direct query command, sets one parameter,
 * fills the table and then applies column rules. account_link_guid must be present, unique,
 * non-null and a string. buddy_guid must be present, non-null and a string. A missing column or a
 * rule that fails surfaces as ColumnConstraintsViolatedException.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a ACCOUNT_LINK object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class AccountLinkEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"AccountLink";

        /// <summary>
        /// The chained this() runs InitClass first, so the table already carries its name when the
        /// given table's rows are imported.
        /// </summary>
        internal AccountLinkEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        internal AccountLinkEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        internal void Fill()
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountLinkSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            // DBNull.Value goes to the procedure in place of an account id; that is the only
            // difference from Fill(accountId).
            PersistableEntity.SetParameterValue(cmd, "@account_guid", DBNull.Value);
            FillDataTable(cmd);
            // The rules come after the fill because they look up columns that the loaded result
            // supplies, and any missing column throws.
            SetConstraints();
        }

        internal void Fill(String accountId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountLinkSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            FillDataTable(cmd);
            SetConstraints();
        }

        internal void FillByBuddy(String accountId)
        {
            // This uses a different procedure, filtered by @buddy_guid rather than @account_guid,
            // with the same fill and rule steps.
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AccountLinkSelectByBuddy);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@buddy_guid", accountId);
            FillDataTable(cmd);
            SetConstraints();
        }

        #region Setup Constraints Methods
        /// <summary>
        /// These run after every fill, so all load paths enforce the same column rules.
        /// </summary>
        private void SetConstraints()
        {
            Setaccount_link_guidConstraints();
            Setbuddy_guidConstraints();
        }

        private void Setaccount_link_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("account_link_guid"))
                {
                    DataColumn column = base.Columns["account_link_guid"];
                    // Only the link id is unique; buddy_guid below has no unique rule, so several
                    // links may share one buddy_guid value.
                    base.ConstraintUnique(column, true);
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    // This throw sits inside the try, so the catch below wraps it: callers get the
                    // 'setting up constraints' message with this exception as InnerException.
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column account_link_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: account_link_guid", ex);
            }
        }//methodend

        private void Setbuddy_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("buddy_guid"))
                {
                    DataColumn column = base.Columns["buddy_guid"];
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column buddy_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: buddy_guid", ex);
            }
        }//methodend
        #endregion
        #region Properties
        /// <summary>
        /// Save procedure names for this table; a table that cannot be updated returns NONE here
        /// instead, as AppointmentCategoryEntity does.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AccountLinkInsert; }
        }
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AccountLinkUpdate; }
        }
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AccountLinkDelete; }
        }
        #endregion
    }
}
