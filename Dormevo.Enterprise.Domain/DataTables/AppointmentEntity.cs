/*
 * Loads appointment rows into a DataTable named APPOINTMENT by account, by account and date range,
 * or by account and appointment id, each through its own stored procedure. It also names the
 * procedures that save those rows. Every Fill sets parameters on a direct query command, fills the
 * table, then calls SetConstraints. SetConstraints demands appointment_guid (unique, non-null,
 * string) and start_date and end_date (non-null, DateTime). Any missing column or failed rule is
 * raised as ColumnConstraintsViolatedException wrapping the cause.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a APPOINTMENT object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class AppointmentEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"APPOINTMENT";

        /// <summary>
        /// Chaining to this() gives the table its name before ImportDataTable runs on the given
        /// rows.
        /// </summary>
        internal AppointmentEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        internal AppointmentEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        /// <summary>
        /// This is the account-only load: one parameter, with no date or id filter at this level.
        /// </summary>
        internal void Fill(String accountId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppointmentSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            FillDataTable(cmd);
            SetConstraints();
        }

        internal void Fill(String accountId, DateTime startDate, DateTime endDate)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppointmentSelectByDateRange);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            // Start and end go to the procedure as given, time of day included; this method
            // neither rounds them to days nor checks that start precedes end.
            PersistableEntity.SetParameterValue(cmd, "@start_date", startDate);
            PersistableEntity.SetParameterValue(cmd, "@end_date", endDate);
            FillDataTable(cmd);
            SetConstraints();
        }

        internal void Fill(String accountId, String appointmentId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppointmentSelectById);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            // @appointment_guid is added to the account filter; otherwise the steps are the same
            // as in the other loads.
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            PersistableEntity.SetParameterValue(cmd, "@appointment_guid", appointmentId);
            FillDataTable(cmd);
            SetConstraints();
        }

        #region Setup Constraints Methods
        /// <summary>
        /// These run after every fill, so all load paths enforce the same column rules.
        /// </summary>
        private void SetConstraints()
        {
            // appointment_guid is checked before the two date columns, and the first failure
            // throws, so the later checks never run.
            Setappointment_guidConstraints();
            Setstart_dateConstraints();
            Setend_dateConstraints();
        }

        private void Setappointment_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("appointment_guid"))
                {
                    DataColumn column = base.Columns["appointment_guid"];
                    // Only appointment_guid is unique; start and end dates may repeat across rows.
                    base.ConstraintUnique(column, true);
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column appointment_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: appointment_guid", ex);
            }
        }//methodend

        private void Setstart_dateConstraints()
        {
            try
            {
                // Both date columns must be DateTime and non-null, so every loaded appointment has
                // a start and an end; no rule relates the two.
                if (base.Columns.Contains("start_date"))
                {
                    DataColumn column = base.Columns["start_date"];
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(DateTime));
                }
                else
                {
                    // This throw is inside the try, so the catch re-wraps it; callers see 'Error
                    // setting up constraints for column: start_date' with this exception as
                    // InnerException.
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column start_date. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: start_date", ex);
            }
        }//methodend

        /// <summary>
        /// Same rule shape as start_date; its own try and catch name end_date in the wrapping
        /// message.
        /// </summary>
        private void Setend_dateConstraints()
        {
            try
            {
                if (base.Columns.Contains("end_date"))
                {
                    DataColumn column = base.Columns["end_date"];
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(DateTime));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column end_date. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: end_date", ex);
            }
        }//methodend
        #endregion
        #region Properties
        /// <summary>
        /// All three save procedures are named here, whereas APPOINTMENT_CATEGORY gives NONE for
        /// update and refuses updates.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppointmentInsert; }
        }
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppointmentUpdate; }
        }
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppointmentDelete; }
        }
        #endregion
    }
}
