/*
 * Loads RESOURCE rows for an account from stored procedures into this table and checks their
 * columns. Each Fill overload builds a select command, adds the account id and optionally one
 * resource id, fills the table through the base class, and then calls SetConstraints.
 * SetConstraints runs one method per column. Each of these requires its column to exist and then
 * marks it as non-null with a fixed type; resource_guid is also made unique. The three overridden
 * properties name the insert, update and delete procedures that PersistableEntity asks its
 * subclasses for.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a RESOURCE object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class ResourceEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"RESOURCE";

        /// <summary>
        /// The chained this() runs InitClass first, so TableName is already "RESOURCE" when the
        /// given table is imported. This constructor never calls SetConstraints, so the column
        /// rules below are applied only after a Fill.
        /// </summary>
        internal ResourceEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        internal ResourceEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        internal void Fill(String accountId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ResourceSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            FillDataTable(cmd);
            // Runs after FillDataTable because the column checks look for columns that the fill
            // brings in. If it ran on an empty table, every check would throw.
            SetConstraints();
        }

        internal void Fill(String accountId, String resourceId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ResourceSelectById);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            PersistableEntity.SetParameterValue(cmd, "@resource_guid", resourceId);
            FillDataTable(cmd);
            SetConstraints();
        }

        #region Setup Constraints Methods
        /// <summary>
        /// These run after every fill, so all load paths enforce the same column rules.
        /// </summary>
        private void SetConstraints()
        {
            // If any column check throws, the exception escapes and the checks after it do not
            // run.
            Setresource_guidConstraints();
            SetnameConstraints();
            SetcolorConstraints();
        }

        /// <summary>
        /// Makes resource_guid a unique, non-null string. When the column is missing, the exception
        /// thrown inside the try is caught by this method's own catch. It is then rethrown wrapped
        /// in a second ColumnConstraintsViolatedException with the setup message, so the "must
        /// exist" text becomes the inner exception.
        /// </summary>
        private void Setresource_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("resource_guid"))
                {
                    DataColumn column = base.Columns["resource_guid"];
                    base.ConstraintUnique(column, true);
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column resource_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: resource_guid", ex);
            }
        }//methodend

        /// <summary>
        /// Non-null string with no uniqueness, so two resources may share a name.
        /// </summary>
        private void SetnameConstraints()
        {
            try
            {
                if (base.Columns.Contains("name"))
                {
                    DataColumn column = base.Columns["name"];
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column name. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: name", ex);
            }
        }//methodend

        /// <summary>
        /// Color is held as a non-null int, so a null or non-integer value breaks this rule.
        /// </summary>
        private void SetcolorConstraints()
        {
            try
            {
                if (base.Columns.Contains("color"))
                {
                    DataColumn column = base.Columns["color"];
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(int));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column color. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: color", ex);
            }
        }//methodend
        #endregion
        #region Properties
        /// <summary>
        /// The procedure PersistableEntity asks for when inserting a resource row.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_ResourceInsert; }
        }
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_ResourceUpdate; }
        }
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_ResourceDelete; }
        }
        #endregion
    }
}
