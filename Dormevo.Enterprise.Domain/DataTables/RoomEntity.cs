/*
 * Reads and saves ROOM rows for one account through stored procedures. Each Fill overload adds the
 * account id, and optionally a room id, to a select command, fills the table through the base
 * class, and then applies column rules. Only two columns are checked: room_guid (unique, non-null
 * string) and name (non-null string). Any missing column makes loading fail with
 * ColumnConstraintsViolatedException. The overridden properties give the base class the ROOM
 * insert, update and delete procedures.
 */
using Dormevo.Enterprise.Domain.Framework;
using System;
using System.Data;
using System.ComponentModel;

namespace Dormevo.Enterprise.Domain.DataTables
{
    /// <summary>
    /// View what properties a ROOM object provides here.Behind the scenes, this class inherits properties from a PersistableEntity.
    /// </summary>
    [DesignerCategory("code")]
    public class RoomEntity : PersistableEntity
    {

        /// <summary>
        /// The name of the table
        /// </summary>
        internal const string TABLE_NAME = @"ROOM";

        /// <summary>
        /// this() first sets TableName to "ROOM". The imported table then gets no column rules from
        /// this class, because only Fill calls SetConstraints.
        /// </summary>
        internal RoomEntity(DataTable dt) : this()
        {
            this.ImportDataTable(dt);
        }

        internal RoomEntity()
        {
            this.InitClass();
        }

        private void InitClass()
        {
            base.TableName = TABLE_NAME;
        }

        internal void Fill(String accountId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_RoomSelect);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            FillDataTable(cmd);
            // The rules need the filled columns to exist, so this call must follow FillDataTable.
            SetConstraints();
        }

        internal void Fill(String accountId, String roomId)
        {
            StoredProcedure sp = StoredProcedureFactory.GetStoredProcedure(StoredProcedureFactory.StoredProcedureName.gb_RoomSelectById);

            IDbCommand cmd = sp.GetDirectQueryCommand();
            PersistableEntity.SetParameterValue(cmd, "@account_guid", accountId);
            PersistableEntity.SetParameterValue(cmd, "@room_guid", roomId);
            FillDataTable(cmd);
            SetConstraints();
        }

        #region Setup Constraints Methods
        /// <summary>
        /// These run after every fill, so all load paths enforce the same column rules.
        /// </summary>
        private void SetConstraints()
        {
            // The checks run in order, so a failing room_guid check means name is never checked.
            Setroom_guidConstraints();
            SetnameConstraints();
        }

        /// <summary>
        /// Gives room_guid uniqueness, non-null values and string type. A missing column throws
        /// inside the try, and the catch wraps that exception in another with the setup message.
        /// </summary>
        private void Setroom_guidConstraints()
        {
            try
            {
                if (base.Columns.Contains("room_guid"))
                {
                    DataColumn column = base.Columns["room_guid"];
                    base.ConstraintUnique(column, true);
                    base.ConstraintNullable(column, false);
                    base.ConstraintDataType(column, typeof(string));
                }
                else
                {
                    throw new ColumnConstraintsViolatedException("Error checking for existance of column room_guid. This column must exist");
                }
            }
            catch (Exception ex)
            {
                throw new ColumnConstraintsViolatedException("Error setting up constraints for column: room_guid", ex);
            }
        }//methodend

        /// <summary>
        /// The name column must exist and hold a non-null string. Duplicate names are allowed.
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
        #endregion
        #region Properties
        /// <summary>
        /// Tells PersistableEntity which procedure inserts room rows.
        /// </summary>
        protected override StoredProcedureFactory.StoredProcedureName InsertStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_RoomInsert; }
        }
        protected override StoredProcedureFactory.StoredProcedureName UpdateStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_RoomUpdate; }
        }
        protected override StoredProcedureFactory.StoredProcedureName DeleteStoredProcedureName
        {
            get { return StoredProcedureFactory.StoredProcedureName.gb_RoomDelete; }
        }
        #endregion
    }
}
