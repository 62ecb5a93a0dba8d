/*
 * Loads appearance rows into a DataTable named APPEARANCE in three ways, each through its own
 * stored procedure: by the appointments in a given table, by account, or by account and appearance
 * id. Every load ends in SetConstraints, which requires an appearance_guid column that is unique,
 * non-null and a string, and throws ColumnConstraintsViolatedException otherwise. The three
 * override properties name the insert, update and delete procedures.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a APPEARANCE object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class AppearanceEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"APPEARANCE";

        /// <summary>
        /// this() sets TableName to APPEARANCE before the imported rows arrive.
        /// </summary>
        internal AppearanceEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        internal AppearanceEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        /// <summary>
        /// Loads the rows referenced by the rows of dtAppointment, passing those rows to the procedure
        /// as XML in one round trip.
        /// </summary>
        internal void Fill(DataTable dtAppointment)
        {
            DataSet ds = new DataSet();
            // A DataTable can belong to only one DataSet, so a copy is added; this also leaves the
            // caller's table and its row states untouched.
            ds.Tables.Add(dtAppointment.Copy());

            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppearanceSelectByAppointments);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            // GetXml writes the rows of the copy with elements named after the table and the
            // default DataSet name, so the procedure's reading of the XML depends on
            // dtAppointment's TableName and column names.
            PersistableEntity.SetParameterValue(cmd, "@xml", ds.GetXml());
            FillDataTable(cmd);
            SetConstraints();
        }

        internal void Fill(String accountId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppearanceSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            FillDataTable(cmd);
            SetConstraints();
        }

        internal void Fill(String accountId, String appearanceId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppearanceSelectById);

            // @appearance_guid is added beside the account parameter; the remaining steps match
            // Fill(accountId).
            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            PersistableEntity.SetParameterValue(cmd, "@appearance_guid", appearanceId);
            FillDataTable(cmd);
            SetConstraints();
        }

        #region Setup Constraints Methods
        /// <summary>
        /// These run after every fill, so all load paths enforce the same column rules.
        /// </summary>
        private void SetConstraints()
        {
            Setappearance_guidConstraints();
        }

        private void Setappearance_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("appearance_guid"))
                {
                    DataColumn column = base.Columns["appearance_guid"];
                    // If setting any rule throws, the catch reports it as
                    // ColumnConstraintsViolatedException with the cause inside; this includes the
                    // missing-column throw in the else branch.
                    base.ConstraintUnique(column, true);
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column appearance_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: appearance_guid", ex);
            }
        }//methodend
        #endregion
        #region Properties
        /// <summary>
        /// Names of the save procedures for APPEARANCE; all three are set, unlike
        /// APPOINTMENT_CATEGORY, whose update name is NONE.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppearanceInsert; }
        }
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppearanceUpdate; }
        }
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppearanceDelete; }
        }
        #endregion
    }
}
