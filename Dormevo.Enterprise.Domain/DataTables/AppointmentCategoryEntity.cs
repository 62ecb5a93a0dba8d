/*
 * Keeps the rows of APPOINTMENT_CATEGORY, each pairing an appointment_guid with a category_guid.
 * Fill turns a copy of an appointment table into XML, passes it to one stored procedure as @xml,
 * loads the result and then checks both guid columns. Insert and delete procedures are named
 * through the overridden properties, but every update path here throws
 * MethodNotSupportedException.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a APPOINTMENT_CATEGORY object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class AppointmentCategoryEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"APPOINTMENT_CATEGORY";

        /// <summary>
        /// The call to this() runs InitClass first, so TableName is already APPOINTMENT_CATEGORY
        /// when the rows of dt are imported.
        /// </summary>
        internal AppointmentCategoryEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        internal AppointmentCategoryEntity()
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
            // A DataTable can belong to only one DataSet, so adding dtAppointment itself would
            // throw when the caller's table already sits in one; the copy, which keeps its rows,
            // avoids that.
            ds.Tables.Add(dtAppointment.Copy());

            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppointmentCategorySelectByAppointments);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            // All the appointment rows go as one XML string, so the number of appointments changes
            // neither the parameter list nor the number of round trips.
            PersistableEntity.SetParameterValue(cmd, "@xml", ds.GetXml());
            FillDataTable(cmd);
            // The checks run on the columns the procedure returned, so a result without
            // appointment_guid or category_guid makes Fill throw.
            SetConstraints();
        }

        #region Setup Constraints Methods
        /// <summary>
        /// These run after every fill, so all load paths enforce the same column rules.
        /// </summary>
        private void SetConstraints()
        {
            Setappointment_guidConstraints();
            Setcategory_guidConstraints();
        }

        private void Setappointment_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("appointment_guid"))
                {
                    DataColumn column = base.Columns["appointment_guid"];
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    // The catch below also catches this exception and wraps it, so a missing
                    // column reaches the caller as the "Error setting up constraints" exception,
                    // with this "must exist" message as its inner exception.
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column appointment_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: appointment_guid", ex);
            }
        }//methodend

        /// <summary>
        /// These are the same checks as for appointment_guid: the column must exist, must not allow
        /// nulls and must hold strings.
        /// </summary>
        private void Setcategory_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("category_guid"))
                {
                    DataColumn column = base.Columns["category_guid"];
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column category_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: category_guid", ex);
            }
        }//methodend
        #endregion
        #region Properties
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppointmentCategoryInsert; }
        }
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            // NONE goes with the two overrides below that throw, because this table has no update
            // procedure.
            get { return StoredProcedureFactory.StoredProcedureName.NONE; }
        }
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppointmentCategoryDelete; }
        }
        #endregion

        internal override void DoUpdates(IDbConnection conn, IDbTransaction trans)
        {
            throw new MethodNotSupportedException("Cannot update APPOINTMENT_CATEGORY table.");
        }

        protected override IDbCommand GetUpdateCommand(bool dataSetCommand)
        {
            throw new MethodNotSupportedException("Cannot update APPOINTMENT_CATEGORY table.");
        }
    }
}
