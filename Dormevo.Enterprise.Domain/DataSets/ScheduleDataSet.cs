/*
 * Holds one account's scheduling data: appointments, their link tables to categories, providers
 * and resources, plus appearance, room, category, provider, resource and recurrence tables, each a
 * typed entity table. A Fill overload loads the tables with constraints switched off. It then adds
 * the relations between them and turns constraints back on, which checks every loaded row at once.
 * Update writes all pending changes in one transaction. Deletes run child tables first and inserts
 * run parent tables first. The static Update wraps a plain DataSet whose tables carry the expected
 * names, then saves it the same way.
 */
using System;
using System.Data;
using System.Data.Common;
using System.ComponentModel;
using System.Globalization;
using System.Xml.Serialization;
using Dormevo.Enterprise.Domain;
using Dormevo.Enterprise.Domain.Framework;
using Dormevo.Enterprise.Domain.Common;
using Dormevo.Enterprise.Domain.DataTables;

namespace Dormevo.Enterprise.Domain.DataSets
{
    [ 
    Serializable()
    ] 
    [DesignerCategoryAttribute("code")]
    public class ScheduleDataSet : DataSet 
    {
        #region Members
        /// <summary>
        /// Account key passed to every account-scoped Fill and to DataUtils.UpdateAccountInfo; the
        /// static Update assigns it after construction because the wrapping constructor does not
        /// take it.
        /// </summary>
        internal string AccountId = "";
        /// <summary>
        /// One typed table per entity, added to Tables in AddTables; Fill, SetConstraints and
        /// Update reach the tables through these fields rather than by name.
        /// </summary>
        private AppointmentEntity     dtAppointment             = null;
        private AppearanceEntity      dtAppearance              = null;
        private RoomEntity            dtRoom                    = null;
        private AppointmentCategoryEntity dtAppointmentCategory     = null;
        private AppointmentProviderEntity dtAppointmentProvider     = null;
        private AppointmentResourceEntity dtAppointmentResource     = null;
        private CategoryEntity        dtCategory                = null;
        private ProviderEntity        dtProvider                = null;
        private ResourceEntity        dtResource                = null;
        private RecurrenceEntity      dtRecurrence              = null;
        #endregion

        #region Constructors

        /// <summary>
        /// Used by the static Update; each entity is built from the incoming table with the same
        /// upper-case name, and InitClass runs first so the set gets its name, locale and case
        /// rules.
        /// </summary>
        private ScheduleDataSet(DataSet ds)
        {
            this.InitClass();
            this.AddTables(ds);
        }

        /// <summary>
        /// InitClass is not called on this path, so DataSetName, Locale and CaseSensitive keep
        /// DataSet defaults; the tables start empty and have no relations until a Fill overload
        /// runs.
        /// </summary>
        public ScheduleDataSet(string accountId)
        {
            this.AccountId = accountId;
            this.AddTables();
        }
        #endregion

        #region Private Methods

            #region Init

        /// <summary>
        /// CaseSensitive false makes string comparisons inside the set, such as unique checks,
        /// ignore case under the en-US locale.
        /// </summary>
        private void InitClass() 
        {
            this.DataSetName        = "ScheduleDataSet";
            this.Prefix             = "";
            this.Namespace          = "http://tempuri.org/ScheduleDataSet.xsd";
            this.Locale             = new System.Globalization.CultureInfo("en-US");
            this.CaseSensitive      = false;
            this.EnforceConstraints = true;
        }

        /// <summary>
        /// Only creates and registers the tables; relations are added later by SetConstraints, so a
        /// freshly built set has none.
        /// </summary>
        private void AddTables()
        {
            this.dtAppearance               = new AppearanceEntity();
            this.dtAppointment              = new AppointmentEntity();
            this.dtAppointmentCategory      = new AppointmentCategoryEntity();
            this.dtAppointmentProvider      = new AppointmentProviderEntity();
            this.dtAppointmentResource      = new AppointmentResourceEntity();
            this.dtCategory                 = new CategoryEntity();
            this.dtProvider                 = new ProviderEntity();
            this.dtResource                 = new ResourceEntity();
            this.dtRoom                     = new RoomEntity();
            this.dtRecurrence               = new RecurrenceEntity();
            
            this.Tables.Add(this.dtAppearance);
            this.Tables.Add(this.dtAppointment);
            this.Tables.Add(this.dtAppointmentCategory);
            this.Tables.Add(this.dtAppointmentProvider);
            this.Tables.Add(this.dtAppointmentResource);
            this.Tables.Add(this.dtCategory);
            this.Tables.Add(this.dtProvider);
            this.Tables.Add(this.dtResource);
            this.Tables.Add(this.dtRoom);
            this.Tables.Add(this.dtRecurrence);
        }

        /// <summary>
        /// These table names are the ones the static Update expects to find in the DataSet it is
        /// given.
        /// </summary>
        private void AddTables(DataSet ds)
        {
            this.dtAppearance               = new AppearanceEntity(ds.Tables["APPEARANCE"]);
            this.dtAppointment              = new AppointmentEntity(ds.Tables["APPOINTMENT"]);
            this.dtAppointmentCategory      = new AppointmentCategoryEntity(ds.Tables["APPOINTMENT_CATEGORY"]);
            this.dtAppointmentProvider      = new AppointmentProviderEntity(ds.Tables["APPOINTMENT_PROVIDER"]);
            this.dtAppointmentResource      = new AppointmentResourceEntity(ds.Tables["APPOINTMENT_RESOURCE"]);
            this.dtCategory                 = new CategoryEntity(ds.Tables["CATEGORY"]);
            this.dtProvider                 = new ProviderEntity(ds.Tables["PROVIDER"]);
            this.dtResource                 = new ResourceEntity(ds.Tables["RESOURCE"]);
            this.dtRoom                     = new RoomEntity(ds.Tables["ROOM"]);
            this.dtRecurrence               = new RecurrenceEntity(ds.Tables["RECURRENCE"]);
            
            this.Tables.Add(this.dtAppearance);
            this.Tables.Add(this.dtAppointment);
            this.Tables.Add(this.dtAppointmentCategory);
            this.Tables.Add(this.dtAppointmentProvider);
            this.Tables.Add(this.dtAppointmentResource);
            this.Tables.Add(this.dtCategory);
            this.Tables.Add(this.dtProvider);
            this.Tables.Add(this.dtResource);
            this.Tables.Add(this.dtRoom);
            this.Tables.Add(this.dtRecurrence);
        }
        #endregion

            #region Constraints
        /// <summary>
        /// Each Relations.Add(name, parent, child) also creates a unique constraint on the parent
        /// column and a foreign key on the child column; for example, APPOINTMENT_ROOM requires
        /// each appointment room_guid to match a room row. Recurrence takes part in no relation.
        /// The names are fixed, so this can run once per instance: a second Fill on the same set
        /// re-adds names that DataRelationCollection rejects as duplicates.
        /// </summary>
        private void SetConstraints()
        {
            this.Relations.Add("APPOINTMENT_APPEARANCE", this.dtAppearance.Columns["appearance_guid"], this.dtAppointment.Columns["appearance_guid"]);
            this.Relations.Add("APPOINTMENT_CATEGORY_APPOINTMENT", this.dtAppointment.Columns["appointment_guid"], this.dtAppointmentCategory.Columns["appointment_guid"]);
            this.Relations.Add("APPOINTMENT_PROVIDER_APPOINTMENT", this.dtAppointment.Columns["appointment_guid"], this.dtAppointmentProvider.Columns["appointment_guid"]);
            this.Relations.Add("APPOINTMENT_RESOURCE_APPOINTMENT", this.dtAppointment.Columns["appointment_guid"], this.dtAppointmentResource.Columns["appointment_guid"]);
            this.Relations.Add("APPOINTMENT_ROOM", this.dtRoom.Columns["room_guid"], this.dtAppointment.Columns["room_guid"]);
            this.Relations.Add("APPOINTMENT_CATEGORY_CATEGORY", this.dtCategory.Columns["category_guid"], this.dtAppointmentCategory.Columns["category_guid"]);
            this.Relations.Add("APPOINTMENT_PROVIDER_PROVIDER", this.dtProvider.Columns["provider_guid"], this.dtAppointmentProvider.Columns["provider_guid"]);
            this.Relations.Add("APPOINTMENT_RESOURCE_RESOURCE", this.dtResource.Columns["resource_guid"], this.dtAppointmentResource.Columns["resource_guid"]);
        }
        #endregion

        #endregion

        #region Public Methods

        /// <summary>
        /// Constraints are off while tables load because children load before parents, for example
        /// appointments before rooms; the link tables need dtAppointment filled first since they
        /// are filled from it. Setting EnforceConstraints back to true checks all rows against the
        /// new relations and throws ConstraintException if, say, an appointment names a room that
        /// was not loaded.
        /// </summary>
        public void Fill()
        {
            this.EnforceConstraints = false;
            this.dtAppointment.Fill(this.AccountId);
            this.dtAppearance.Fill(this.AccountId);
            this.dtAppointmentCategory.Fill(this.dtAppointment);
            this.dtAppointmentProvider.Fill(this.dtAppointment);
            this.dtAppointmentResource.Fill(this.dtAppointment);
            this.dtRoom.Fill(this.AccountId);
            this.dtCategory.Fill(this.AccountId);
            this.dtProvider.Fill(this.AccountId);
            this.dtResource.Fill(this.AccountId);
            this.dtRecurrence.Fill(this.AccountId);

            this.SetConstraints();
            this.EnforceConstraints = true;
        }
        /// <summary>
        /// Only appointments are limited by the date range; appearance and link rows are fetched
        /// from the loaded appointment table, while rooms, categories, providers, resources and
        /// recurrences are fetched by account id alone.
        /// </summary>
        public void Fill(DateTime startDate, DateTime endDate)
        {
            this.EnforceConstraints = false;
            this.dtAppointment.Fill(this.AccountId, startDate, endDate);
            this.dtAppearance.Fill(this.dtAppointment);
            this.dtAppointmentCategory.Fill(this.dtAppointment);
            this.dtAppointmentProvider.Fill(this.dtAppointment);
            this.dtAppointmentResource.Fill(this.dtAppointment);
            this.dtRoom.Fill(this.AccountId);
            this.dtCategory.Fill(this.AccountId);
            this.dtProvider.Fill(this.AccountId);
            this.dtResource.Fill(this.AccountId);
            this.dtRecurrence.Fill(this.AccountId);

            this.SetConstraints();
            this.EnforceConstraints = true;
        }

        /// <summary>
        /// Same pattern as the date-range Fill, with the appointment table narrowed to one
        /// appointment id.
        /// </summary>
        public void Fill(string appointmentId)
        {
            this.EnforceConstraints = false;
            this.dtAppointment.Fill(this.AccountId, appointmentId);
            this.dtAppearance.Fill(this.dtAppointment);
            this.dtAppointmentCategory.Fill(this.dtAppointment);
            this.dtAppointmentProvider.Fill(this.dtAppointment);
            this.dtAppointmentResource.Fill(this.dtAppointment);
            this.dtRoom.Fill(this.AccountId);
            this.dtCategory.Fill(this.AccountId);
            this.dtProvider.Fill(this.AccountId);
            this.dtResource.Fill(this.AccountId);
            this.dtRecurrence.Fill(this.AccountId);

            this.SetConstraints();
            this.EnforceConstraints = true;
        }



        /// <summary>
        /// Lets callers save a plain DataSet by copying its named tables into a typed instance
        /// first.
        /// </summary>
        public static void Update(string accountId, DataSet ds)
        {
            ScheduleDataSet dataUpdater = new ScheduleDataSet(ds);
            dataUpdater.AccountId = accountId;
            dataUpdater.Update();
        }

        /// <summary>
        /// Opens one connection and one transaction shared by every table write, so either all
        /// changes commit or none do.
        /// </summary>
        public void Update()
        {
            IDbConnection conn = DatabaseHelper.GetConnection();
            conn.Open();
            IDbTransaction trans = conn.BeginTransaction();
            try
            {
                // Runs inside the try before any table write, so a failure here also triggers the
                // rollback path; it is given neither conn nor trans.
                DataUtils.UpdateAccountInfo(this.AccountId, this);

                // delete
                this.dtAppointmentProvider.DoDeletes(conn, trans);
                // Deletes go child first: provider, resource and category link rows, then
                // appointments, then appearance and the lookup tables, so rows referring to a
                // record are removed before that record.
                this.dtAppointmentResource.DoDeletes(conn, trans);
                this.dtAppointmentCategory.DoDeletes(conn, trans);
                
                this.dtAppointment.DoDeletes(conn, trans);
                this.dtAppearance.DoDeletes(conn, trans);
                
                this.dtRoom.DoDeletes(conn, trans);
                this.dtCategory.DoDeletes(conn, trans);
                this.dtProvider.DoDeletes(conn, trans);
                this.dtResource.DoDeletes(conn, trans);
                this.dtRecurrence.DoDeletes(conn, trans);

                // inserts and updates
                this.dtRoom.DoInserts(conn, trans);
                // Inserts go parent first, the reverse of the delete order: rooms, categories,
                // providers, resources and appearance before appointments, and appointments before
                // their link rows.
                this.dtRoom.DoUpdates(conn, trans);
                
                this.dtCategory.DoInserts(conn, trans);
                this.dtCategory.DoUpdates(conn, trans);
                this.dtProvider.DoInserts(conn, trans);
                this.dtProvider.DoUpdates(conn, trans);
                this.dtResource.DoInserts(conn, trans);
                this.dtResource.DoUpdates(conn, trans);
                
                this.dtAppearance.DoInserts(conn, trans);
                this.dtAppearance.DoUpdates(conn, trans);
                
                this.dtAppointment.DoInserts(conn, trans);
                this.dtAppointment.DoUpdates(conn, trans);

                // Link tables get inserts and deletes only; link rows in Modified state are not
                // written by this method.
                this.dtAppointmentCategory.DoInserts(conn, trans);
                this.dtAppointmentProvider.DoInserts(conn, trans);
                this.dtAppointmentResource.DoInserts(conn, trans);

                // Recurrence is last and has no relation in this set, so its position is not tied
                // to any other table.
                this.dtRecurrence.DoInserts(conn, trans);
                this.dtRecurrence.DoUpdates(conn, trans);
                
                // No AcceptChanges call follows, and the adapters write GetChanges copies, so the
                // rows in this set keep their Added, Modified and Deleted states after the commit.
                trans.Commit();
            }
            catch (Exception ex)
            {
                // Rolls back every table write made so far and rethrows to the caller; the finally
                // block closes the connection on both the success and the failure path.
                trans.Rollback();
                throw ex;
            }
            finally
            {
                conn.Close();
            }
        }
        #endregion 
    }
}
