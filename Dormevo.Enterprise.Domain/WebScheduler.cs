/*
 * Static gateway between callers and the typed scheduling data sets. Each read method builds the
 * matching data set, scoped by an account id for most kinds, runs one Fill overload and returns
 * the filled set. Each write method hands a caller-edited DataSet to the static Update of the
 * matching type. The usual cycle is to read a set here, change its rows, then pass that same set
 * back to the Update method of the same kind with the same account id. CreateAccount joins both
 * halves by adding one account row and saving it at once, and no state is kept between calls.
 */
namespace Dormevo.Enterprise.Domain
{
    using Dormevo.Enterprise.Domain.DataSets;
    using Dormevo.Enterprise.Domain.Framework;
    using Dormevo.Utility;
    using System;
    using System.Collections;
    using System.Data;
    using System.Xml.Schema;

    public class WebScheduler
    {
        /// <summary>
        /// Instances carry no fields, so creating one gives nothing beyond calling the static
        /// members directly.
        /// </summary>
        public WebScheduler()
        {
        }

        /// <summary>
        /// Builds a new account row from the arguments, adds it to a freshly filled AccountDataSet
        /// and saves it through UpdateAccounts, returning that same set so the caller can read the
        /// generated account_guid and date_added from the new row.
        /// </summary>
        public static AccountDataSet CreateAccount(string name, string password, string email, string config_xml, DateTime expiration, string notes)
        {
            AccountDataSet dataSet;
            DataRow row;
            try
            {
                dataSet = new AccountDataSet();
                // The set is filled before NewRow is called, and whatever this call loads stays in
                // the returned set alongside the new row.
                dataSet.Fill("", "", "");
                row = dataSet.Tables["account"].NewRow();
                // Each call generates a fresh GUID string as the account key, so the caller never
                // supplies one and two calls with identical arguments still get different keys.
                row["account_guid"] = Guid.NewGuid().ToString();
                row["name"] = name;
                // New accounts always start with the admin flag at zero; no parameter lets a
                // caller set it.
                row["is_admin"] = 0;
                row["password"] = password;
                row["email"] = email;
                row["config_xml"] = config_xml;
                row["expiration"] = expiration;
                row["notes"] = notes;
                // Stamped with local time from DateTime.Now, not UTC.
                row["date_added"] = DateTime.Now;
                try
                {
                    // Rows.Add checks the table's constraints, so a violation throws here, before
                    // UpdateAccounts writes anything.
                    dataSet.Tables["account"].Rows.Add(row);
                }
                catch (Exception)
                {
                    throw;
                }
                // Saves the added row; if this throws, the row exists only in the in-memory set,
                // which the caller never receives.
                UpdateAccounts(dataSet);
            }
            catch (Exception exception)
            {
                throw exception;
            }
            return dataSet;
        }

        /// <summary>
        /// The account id is bound in the constructor, so Fill needs no arguments to scope the load
        /// to that account.
        /// </summary>
        public static CategoryDataSet GetCategories(string accountId)
        {
            try
            {
                CategoryDataSet set = new CategoryDataSet(accountId);
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Same account scoping as above, with categoryId passed on to the one-argument Fill
        /// overload.
        /// </summary>
        public static CategoryDataSet GetCategories(string accountId, string categoryId)
        {
            try
            {
                CategoryDataSet set = new CategoryDataSet(accountId);
                set.Fill(categoryId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// All three filters go to one Fill overload; CreateAccount calls that same overload with
        /// empty strings.
        /// </summary>
        public static AccountDataSet GetAccounts(string accountId, string name, string password)
        {
            try
            {
                AccountDataSet set = new AccountDataSet();
                set.Fill(accountId, name, password);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Same shape as GetAccounts, but the AccountDataSet is constructed without arguments and
        /// filtering is done only by FillByAccountId.
        /// </summary>
        public static AccountDataSet GetAccountsByAccountId(string accountId, string password)
        {
            try
            {
                AccountDataSet set = new AccountDataSet();
                set.FillByAccountId(accountId, password);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Uses FillByLogin with the name and password as given; any matching rule lives inside
        /// AccountDataSet.
        /// </summary>
        public static AccountDataSet GetAccountsByLogin(string name, string password)
        {
            try
            {
                AccountDataSet set = new AccountDataSet();
                set.FillByLogin(name, password);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// The only read here with no account argument at all: the set is constructed without an id
        /// and Fill is called with none.
        /// </summary>
        public static AccountLinkDataSet GetAccountLinks()
        {
            try
            {
                AccountLinkDataSet set = new AccountLinkDataSet();
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Takes the same argument as GetAccountLinksByBuddy; the two differ only in calling Fill
        /// rather than FillByBuddy, so which column the id is matched against is decided inside
        /// AccountLinkDataSet.
        /// </summary>
        public static AccountLinkDataSet GetAccountLinks(string accountId)
        {
            try
            {
                AccountLinkDataSet set = new AccountLinkDataSet();
                set.Fill(accountId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static AccountLinkDataSet GetAccountLinksByBuddy(string accountId)
        {
            try
            {
                AccountLinkDataSet set = new AccountLinkDataSet();
                set.FillByBuddy(accountId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Appearances, providers, recurrences, resources and rooms below share one pattern: the
        /// account id always goes to the constructor, the one-argument form calls Fill with no
        /// arguments, and the two-argument form passes the extra id to Fill.
        /// </summary>
        public static AppearanceDataSet GetAppearances(string accountId)
        {
            try
            {
                AppearanceDataSet set = new AppearanceDataSet(accountId);
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static AppearanceDataSet GetAppearances(string accountId, string appearanceId)
        {
            try
            {
                AppearanceDataSet set = new AppearanceDataSet(accountId);
                set.Fill(appearanceId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static ProviderDataSet GetProviders(string accountId)
        {
            try
            {
                ProviderDataSet set = new ProviderDataSet(accountId);
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static ProviderDataSet GetProviders(string accountId, string providerId)
        {
            try
            {
                ProviderDataSet set = new ProviderDataSet(accountId);
                set.Fill(providerId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static RecurrenceDataSet GetRecurrences(string accountId)
        {
            try
            {
                RecurrenceDataSet set = new RecurrenceDataSet(accountId);
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static RecurrenceDataSet GetRecurrences(string accountId, string recurrenceId)
        {
            try
            {
                RecurrenceDataSet set = new RecurrenceDataSet(accountId);
                set.Fill(recurrenceId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static ResourceDataSet GetResources(string accountId)
        {
            try
            {
                ResourceDataSet set = new ResourceDataSet(accountId);
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static ResourceDataSet GetResources(string accountId, string resourceId)
        {
            try
            {
                ResourceDataSet set = new ResourceDataSet(accountId);
                set.Fill(resourceId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static RoomDataSet GetRooms(string accountId)
        {
            try
            {
                RoomDataSet set = new RoomDataSet(accountId);
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static RoomDataSet GetRooms(string accountId, string roomId)
        {
            try
            {
                RoomDataSet set = new RoomDataSet(accountId);
                set.Fill(roomId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static ScheduleDataSet GetSchedules(string accountId)
        {
            try
            {
                ScheduleDataSet set = new ScheduleDataSet(accountId);
                set.Fill();
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Passes the date range unchanged to Fill; whether the bounds are inclusive is decided
        /// inside ScheduleDataSet.
        /// </summary>
        public static ScheduleDataSet GetSchedules(string accountId, DateTime startDate, DateTime endDate)
        {
            try
            {
                ScheduleDataSet set = new ScheduleDataSet(accountId);
                set.Fill(startDate, endDate);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// The overload is picked by the second argument's type: a string appointment id selects
        /// Fill(string) instead of the date-range Fill.
        /// </summary>
        public static ScheduleDataSet GetSchedules(string accountId, string appointmentId)
        {
            try
            {
                ScheduleDataSet set = new ScheduleDataSet(accountId);
                set.Fill(appointmentId);
                return set;
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// The only member without a try block; the procedure name and the untyped ArrayList go
        /// straight to GenericStoredProcedure, which decides how the list entries are used and what
        /// DataSet comes back.
        /// </summary>
        public static DataSet RunStoredProcedure(string storedProcedure, ArrayList parameters)
        {
            GenericStoredProcedure procedure = new GenericStoredProcedure();
            return procedure.RunStoredProcedure(storedProcedure, parameters);
        }

        /// <summary>
        /// Takes a plain DataSet so callers can pass back the AccountDataSet they got from a Get
        /// method or CreateAccount.
        /// </summary>
        public static void UpdateAccounts(DataSet ds)
        {
            try
            {
                AccountDataSet.Update(ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Like accounts, account links are saved without an account id, unlike every other kind
        /// below.
        /// </summary>
        public static void UpdateAccountLinks(DataSet ds)
        {
            try
            {
                AccountLinkDataSet.Update(ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// The account id goes alongside the edited set to the static Update of the same type the
        /// matching Get method filled, so callers should pass the id they read the set with.
        /// </summary>
        public static void UpdateAppearances(string accountId, DataSet ds)
        {
            try
            {
                AppearanceDataSet.Update(accountId, ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static void UpdateCategories(string accountId, DataSet ds)
        {
            try
            {
                CategoryDataSet.Update(accountId, ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static void UpdateProviders(string accountId, DataSet ds)
        {
            try
            {
                ProviderDataSet.Update(accountId, ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static void UpdateRecurrences(string accountId, DataSet ds)
        {
            try
            {
                RecurrenceDataSet.Update(accountId, ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static void UpdateResources(string accountId, DataSet ds)
        {
            try
            {
                ResourceDataSet.Update(accountId, ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        public static void UpdateRooms(string accountId, DataSet ds)
        {
            try
            {
                RoomDataSet.Update(accountId, ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }

        /// <summary>
        /// Saves any schedule set, whether it came from the full, date-range or appointment
        /// overload of GetSchedules.
        /// </summary>
        public static void UpdateSchedules(string accountId, DataSet ds)
        {
            try
            {
                ScheduleDataSet.Update(accountId, ds);
            }
            catch (Exception exception)
            {
                throw exception;
            }
        }
    }
}
