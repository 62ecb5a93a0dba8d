/*
 * Loads and writes the APPOINTMENT_RESOURCE link table, where each row pairs an appointment_guid
 * with a resource_guid and rows can only be added or removed. Fill serializes a copy of the
 * caller's appointment table to XML and passes it to a select procedure, and after the rows arrive
 * SetConstraints requires both key columns and marks them non-nullable with their types. The
 * static Insert and Delete each build one command from StoredProcedureFactory and execute it at
 * once. The procedure-name overrides give the inherited persistence code its names, while every
 * update path throws MethodNotSupportedException.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a APPOINTMENT_RESOURCE object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class AppointmentResourceEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"APPOINTMENT_RESOURCE";

        /// <summary>
        /// The chained parameterless constructor sets the table name before the caller's rows are
        /// imported.
        /// </summary>
        internal AppointmentResourceEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        /// <summary>
        /// Both constructors reach InitClass, so TableName is always APPOINTMENT_RESOURCE.
        /// </summary>
        internal AppointmentResourceEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        /// <summary>
        /// The appointments in dtAppointment select which resource links are loaded, and they are
        /// sent together as one XML parameter.
        /// </summary>
        internal void Fill(DataTable dtAppointment)
        {
            DataSet ds = new DataSet();
            // The table is copied because a DataTable can belong to only one DataSet, and the
            // caller's table may already belong to another.
            ds.Tables.Add(dtAppointment.Copy());

            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppointmentResourceSelectByAppointments);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            // An input table with no rows still produces an XML string, only with no rows in it.
            PersistableEntity.SetParameterValue(cmd, "@xml", ds.GetXml());
            FillDataTable(cmd);
            // This must follow FillDataTable, because the column checks look for appointment_guid
            // and resource_guid in the loaded result and throw if either is missing.
            SetConstraints();
        }

        #region gb_AppointmentResourceInsert Method

        ///<summary>
        ///Calls gb_AppointmentResourceInsert
        ///</summary>
        public static void Insert(string appointment_guid, string resource_guid)
        {
            
            // Runs the insert procedure with both guids as strings; no result comes back, so only
            // an exception shows that it failed.
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppointmentResourceInsert);

            IDbCommand cmd = sp.GetDirectQueryCommand();

            PersistableEntity.SetParameterValue(cmd, "@appointment_guid", appointment_guid);
            PersistableEntity.SetParameterValue(cmd, "@resource_guid", resource_guid);
            				
            PersistableEntity.ExecuteNonQuery(cmd);
            
        }
        #endregion

        #region gb_AppointmentResourceDelete Method
        ///<summary>
        ///Calls gb_AppointmentResourceDelete
        ///</summary>
        public static void Delete(string appointment_guid, string resource_guid)
        {
            
            // The two guids go under the @Original_ parameter names, which differ from the ones
            // Insert uses.
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_AppointmentResourceDelete);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            
            PersistableEntity.SetParameterValue(cmd, "@Original_appointment_guid", appointment_guid);
            PersistableEntity.SetParameterValue(cmd, "@Original_resource_guid", resource_guid);
            				
            PersistableEntity.ExecuteNonQuery(cmd);
            
        }
        #endregion

        #region Setup Constraints Methods
        /// <summary>
        /// The checks run in order, so a failure on appointment_guid means resource_guid is never
        /// checked.
        /// </summary>
        private void SetConstraints()
        {
            Setappointment_guidConstraints();
            Setresource_guidConstraints();
        }

        private void Setappointment_guidConstraints()
        {
            try
            {
                //get column
                if (base.Columns.Contains("appointment_guid"))
                {
                    DataColumn column = base.Columns["appointment_guid"];
                    //set to nullable or not nullable
                    base.ConstraintNullable(column, false);
                    // This column is given both string and Guid as its types, while resource_guid
                    // gets string alone.
                    base.ConstraintDataType(column, typeof(string), typeof(Guid));

                }
                else
                {
                    // Because this throw is inside the try, the catch below rewraps it, and the
                    // 'must exist' message ends up as the inner exception.
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column appointment_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: appointment_guid", ex);
            }
        }//methodend

        /// <summary>
        /// Applies the same checks as appointment_guid to resource_guid, with a single string type
        /// and the same rewrapping of failures.
        /// </summary>
        private void Setresource_guidConstraints()
        {
            try
            {
                //get column
                if (base.Columns.Contains("resource_guid"))
                {
                    DataColumn column = base.Columns["resource_guid"];
                    //set to nullable or not nullable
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
        #endregion
        #region Virtual Methods
        #region Properties
        /// <summary>
        /// The insert and delete names match the static methods, and NONE stands for the update
        /// that this table refuses.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppointmentResourceInsert; }
        }        
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.NONE; }
        }        
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_AppointmentResourceDelete; }
        }
        #endregion

        /// <summary>
        /// Any save that would update rows fails, so a changed link has to be stored as a Delete
        /// followed by an Insert.
        /// </summary>
        internal override void DoUpdates(IDbConnection conn, IDbTransaction trans)
        {
            throw new MethodNotSupportedException("Cannot update APPOINTMENT_RESOURCE table.");
        }

        /// <summary>
        /// The update command is refused as well, so no update command can be made for this table,
        /// either directly or through the save path.
        /// </summary>
        protected override IDbCommand GetUpdateCommand(bool dataSetCommand)
        {
            throw new MethodNotSupportedException("Cannot update APPOINTMENT_RESOURCE table.");
        }

        #endregion
    }


}
