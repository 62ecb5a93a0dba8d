using System;
using System.Data.SqlClient;
using System.Collections;

namespace Dormevo.Enterprise.Domain.Framework
{
	/// <summary>
	/// Hands out one shared StoredProcedure object per procedure name, created the first time that
	/// name is asked for.
	/// </summary>
	public class StoredProcedureFactory {
		/// <summary>
		/// This enumeration lists all Stored Procedures from which you can request a new StoredProcedure.
		/// </summary>
		public enum StoredProcedureName 
		{
			
			/// <summary>
			/// The numeric values jump at 100 and 120. Lookup never uses them, because the cache
			/// key is the member name.
			/// </summary>
			NONE = -1,
			gb_AppearanceDelete,
			gb_AppearanceInsert,
			gb_AppearanceSelect,
			gb_AppearanceSelectByAppointments,
			gb_AppearanceUpdate,
			gb_AppointmentCategoryDelete,
			gb_AppointmentCategoryInsert,
			gb_AppointmentCategorySelect,
			gb_AppointmentCategorySelectByAppointments,
			gb_AppointmentDelete,
			gb_AppointmentInsert,
			gb_AppointmentProviderDelete,
			gb_AppointmentProviderInsert,
			gb_AppointmentProviderSelect,
			gb_AppointmentProviderSelectByAppointments,
			gb_AppointmentSelect,
			gb_AppointmentSelectByDateRange,
			gb_AppointmentUpdate,
			gb_CategoryDelete,
			gb_CategoryInsert,
			gb_CategorySelect,
			gb_CategorySelectByAppointmentCategorys,
			gb_CategoryUpdate,
			gb_ProviderDelete,
			gb_ProviderInsert,
			gb_ProviderSelect,
			gb_ProviderSelectByAppointmentProviders,
			gb_ProviderUpdate,
			gb_RoomDelete,
			gb_RoomInsert,
			gb_RoomSelect,
			gb_RoomSelectByAppointments,
			gb_RoomUpdate,
			/// <summary>
			/// The value 100 restarts the numbering. Later members count up from it, so their
			/// values do not depend on the members listed above.
			/// </summary>
			gb_AppointmentSelectById = 100,
			gb_AccountDelete,
			gb_AccountInsert,
			gb_AccountSelect,
			gb_AccountUpdate,
			gb_AppearanceSelectById,
			gb_CategorySelectById,
			gb_ProviderSelectById,
			gb_RoomSelectById,
			gb_AccountSelectById,
			gb_AccountLinkDelete,
			gb_AccountLinkInsert,
			gb_AccountLinkSelect,
			gb_AccountLinkUpdate,
			gb_AccountLinkSelectById,
			gb_AccountLinkSelectByBuddy,
			gb_AccountSelectByBuddy,
			gb_AccountSelectByLogin,
			/// <summary>
			/// The value 120 restarts the numbering again, giving the recurrence and resource
			/// members 120 to 134.
			/// </summary>
			gb_RecurrenceDelete = 120,
			gb_RecurrenceInsert,
			gb_RecurrenceSelect,
			gb_RecurrenceSelectById,
			gb_RecurrenceUpdate,
			gb_AppointmentResourceDelete,
			gb_AppointmentResourceInsert,
			gb_AppointmentResourceSelect,
			gb_AppointmentResourceSelectByAppointments,
			gb_ResourceDelete,
			gb_ResourceInsert,
			gb_ResourceSelect,
			gb_ResourceSelectByAppointmentResources,
			gb_ResourceUpdate,
			gb_ResourceSelectById
		}

		private static StoredProcedureFactory _instance = null;
		private Hashtable mStoredProcedures;

		private StoredProcedureFactory()
		{
			mStoredProcedures = new Hashtable();
		}
		/// <summary>
		/// Creates the factory and its empty cache on first call.
		/// </summary>
		private static StoredProcedureFactory GetInstance()
		{
			if(_instance == null) 
			{
				_instance = new StoredProcedureFactory();
			}

			return _instance;
		}
		/// <summary>
		/// This method will return a StoredProcedure to the caller with the appropriate parameter and dataset information settuped.
		/// </summary>
		/// <param name="sp">Stored Procedure Name to Return From the List</param>
		/// <returns>Stored Procedure with appropriate parameters and parameter information included</returns>
		internal static StoredProcedure GetStoredProcedure(StoredProcedureName sp)
		{
			return GetInstance().PrivateGetStoredProcedure(sp);
		}

		/// <summary>
		/// The member name, e.g. "gb_RoomSelect", is both the cache key and the procedure name
		/// passed to StoredProcedure. Renaming a member therefore changes which database procedure
		/// is used. Every caller asking for the same member gets the same instance; the lock keeps
		/// concurrent requests from adding the same name twice.
		/// </summary>
		private StoredProcedure PrivateGetStoredProcedure(StoredProcedureName sp)
		{
			lock(mStoredProcedures)
			{
				if(!mStoredProcedures.Contains(sp.ToString()))
				{
					mStoredProcedures.Add(sp.ToString(), new StoredProcedure(sp.ToString()));
				}
				return (StoredProcedure)mStoredProcedures[sp.ToString()];
			}
		}


	}
}
