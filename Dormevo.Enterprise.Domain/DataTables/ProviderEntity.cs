/*
 * Loads and writes PROVIDER rows, each with a provider_guid key, a name and an integer color.
 * Three Fill overloads choose a select procedure: one takes an appointment-provider link table
 * serialized to XML, one takes an account id, and one takes an account id and a provider id. Each
 * then calls SetConstraints to require those columns, typed and non-nullable, with provider_guid
 * also unique. The static Insert, Update and Delete each build one command from
 * StoredProcedureFactory. Insert and Update hand a Hashtable of values to ExecuteCommand, and
 * Update and Delete pass the key and a time_stamp under @Original_ names.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.Collections;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a PROVIDER object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class ProviderEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"PROVIDER";

        /// <summary>
        /// The parameterless constructor has set the table name by the time the caller's rows are
        /// imported.
        /// </summary>
        internal ProviderEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        /// <summary>
        /// Both constructors reach InitClass, so TableName is always PROVIDER.
        /// </summary>
        internal ProviderEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        /// <summary>
        /// The link rows in dtAppointmentProvider choose which providers are loaded, so calling
        /// this with the rows that AppointmentProviderEntity.Fill produced loads the providers
        /// those links point to.
        /// </summary>
        internal void Fill(DataTable dtAppointmentProvider)
        {
            DataSet ds = new DataSet();
            // The table is copied because a DataTable can belong to only one DataSet, and the
            // caller's table may already belong to another.
            ds.Tables.Add(dtAppointmentProvider.Copy());

            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ProviderSelectByAppointmentProviders);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            // Every row of the copy is written into one XML string, so an empty link table still
            // sends XML, just with no rows in it.
            PersistableEntity.SetParameterValue(cmd, "@xml", ds.GetXml());
            FillDataTable(cmd);
            // Constraints come after the fill because each check needs its column to already be in
            // the loaded result.
            SetConstraints();
        }

        internal void Fill(String accountId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ProviderSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);

            FillDataTable(cmd);
            SetConstraints();

        }//methodend

        internal void Fill(String accountId, String providerId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ProviderSelectById);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            PersistableEntity.SetParameterValue(cmd, "@provider_guid", providerId);

            FillDataTable(cmd);
            SetConstraints();

        }//methodend


        #region gb_ProviderInsert Method

        ///<summary>
        ///Calls gb_ProviderInsert
        ///</summary>
        public static void Insert(string provider_guid, Hashtable values)
        {
            
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ProviderInsert);

            IDbCommand cmd = sp.GetDirectQueryCommand();

            // Only the key is set by name; every other value travels in the Hashtable that
            // ExecuteCommand receives along with the command.
            PersistableEntity.SetParameterValue(cmd, "@provider_guid", provider_guid);     				
            PersistableEntity.ExecuteCommand(cmd, values);
            
        }
        #endregion

        #region gb_ProviderUpdate Method
        ///<summary>
        ///Calls gb_ProviderUpdate
        ///</summary>
        public static void Update(string provider_guid, string time_stamp, Hashtable values)
        {
            
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ProviderUpdate);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            
            // The key and the caller's time_stamp both go under @Original_ names, and the new
            // values come from the Hashtable.
            PersistableEntity.SetParameterValue(cmd, "@Original_provider_guid", provider_guid);
            PersistableEntity.SetParameterValue(cmd, "@Original_time_stamp", time_stamp);
            PersistableEntity.ExecuteCommand(cmd, values);
            
        }
        #endregion

        #region gb_ProviderDelete Method
        ///<summary>
        ///Calls gb_ProviderDelete
        ///</summary>
        public static void Delete(string provider_guid, string time_stamp)
        {
            
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_ProviderDelete);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            
            // Uses the same two @Original_ values as Update but takes no Hashtable and runs with
            // ExecuteNonQuery.
            PersistableEntity.SetParameterValue(cmd, "@Original_provider_guid", provider_guid);
            PersistableEntity.SetParameterValue(cmd, "@Original_time_stamp", time_stamp);
            				
            PersistableEntity.ExecuteNonQuery(cmd);
            
        }
        #endregion

        #region Setup Constraints Methods
        /// <summary>
        /// The key is checked first, then name, then color, and the first exception ends the
        /// sequence.
        /// </summary>
        private void SetConstraints()
        {
            Setprovider_guidConstraints();
            SetnameConstraints();
            SetcolorConstraints();
        }

        private void Setprovider_guidConstraints()
        {
            try
            {
                //get column
                if (base.Columns.Contains("provider_guid"))
                {
                    DataColumn column = base.Columns["provider_guid"];
                    //set to nullable or not nullable
                    base.ConstraintUnique(column, true);
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));

                }
                else
                {
                    // Thrown inside the try, so the catch below wraps it, and the 'must exist'
                    // message becomes the inner exception.
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column provider_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: provider_guid", ex);
            }
        }//methodend

        /// <summary>
        /// name is required and typed as string but, unlike the key, not unique.
        /// </summary>
        private void SetnameConstraints()
        {
            try
            {
                //get column
                if (base.Columns.Contains("name"))
                {
                    DataColumn column = base.Columns["name"];
                    //set to nullable or not nullable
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

        private void SetcolorConstraints()
        {
            try
            {
                //get column
                if (base.Columns.Contains("color"))
                {
                    DataColumn column = base.Columns["color"];
                    //set to nullable or not nullable
                    base.ConstraintNullable(column, false);
                    // color is typed as int, so the loaded column must hold whole numbers, not
                    // strings.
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
        /// All three procedure names are real here, so the inherited persistence code can insert,
        /// update and delete PROVIDER rows, unlike the link tables, which refuse updates.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_ProviderInsert; }
        }        
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_ProviderUpdate; }
        }        
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_ProviderDelete; }
        }
        #endregion
    }


}
