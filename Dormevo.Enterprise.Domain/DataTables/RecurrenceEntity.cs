/*
 * Loads recurrence rows into a DataTable named RECURRENCE, either by account or by account and
 * recurrence id, through two stored procedures. It also names the procedures that save those rows.
 * Each Fill fills the table, then SetConstraints requires recurrence_guid (unique, non-null,
 * string) and recurrence_type (non-null, int). A missing column or a failed rule becomes
 * ColumnConstraintsViolatedException with the cause inside.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a RECURRENCE object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class RecurrenceEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"RECURRENCE";

        /// <summary>
        /// this() runs first, so TableName is RECURRENCE when the given table is imported.
        /// </summary>
        internal RecurrenceEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        internal RecurrenceEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        internal void Fill(String accountId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_RecurrenceSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            FillDataTable(cmd);
            SetConstraints();
        }

        internal void Fill(String accountId, String recurrenceId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_RecurrenceSelectById);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            // The id parameter is added beside the account one; the fill and rule steps match
            // Fill(accountId).
            PersistableEntity.SetParameterValue(cmd, "@recurrence_guid", recurrenceId);
            FillDataTable(cmd);
            SetConstraints();
        }

        #region Setup Constraints Methods
        /// <summary>
        /// These run after every fill, so all load paths enforce the same column rules.
        /// </summary>
        private void SetConstraints()
        {
            // recurrence_guid is checked first; if it fails, the exception stops recurrence_type
            // from being checked at all.
            Setrecurrence_guidConstraints();
            Setrecurrence_typeConstraints();
        }

        private void Setrecurrence_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("recurrence_guid"))
                {
                    DataColumn column = base.Columns["recurrence_guid"];
                    // Unique applies to recurrence_guid alone; recurrence_type values may repeat
                    // freely.
                    base.ConstraintUnique(column, true);
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column recurrence_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: recurrence_guid", ex);
            }
        }//methodend

        private void Setrecurrence_typeConstraints()
        {
            try
            {
                if (base.Columns.Contains("recurrence_type"))
                {
                    DataColumn column = base.Columns["recurrence_type"];
                    base.ConstraintNullable(column, false);
                    // recurrence_type is the only int column rule in these entities; the others
                    // are string or DateTime.
                    base.ConstraintDataType(column, typeof(int));
                }
                else
                {
                    // This throw is inside the try, so the catch re-wraps it and the caller sees
                    // the 'setting up constraints' message with this exception as InnerException.
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column recurrence_type. This column must exist");
                }
            }
            catch (Exception ex)
            {
                // Every failure in this method, whether a missing column or a rule that cannot be
                // set, leaves as ColumnConstraintsViolatedException.
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: recurrence_type", ex);
            }
        }//methodend
        #endregion
        #region Properties
        /// <summary>
        /// Save procedures for RECURRENCE; unlike APPOINTMENT_CATEGORY, an update procedure is
        /// named, so this entity does not refuse updates here.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_RecurrenceInsert; }
        }
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_RecurrenceUpdate; }
        }
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_RecurrenceDelete; }
        }
        #endregion
    }
}
