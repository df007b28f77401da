/*
 * Wraps event stored procedures in a static class. Signaling stores an event with its category
 * Guid, ids, entity data, name-value pairs serialized to XML and the current principal's encrypted
 * token. It can also subscribe listed users to the newly generated event id. A subscription is
 * keyed by six values, and the public overloads without a signal id pass 0 for it. Processor
 * methods fetch and mark events or subscriptions and turn rows into objects by column position, so
 * procedure result columns must keep the converters' order.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Diagnostics;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Database;
using Connectivity.Core.Security;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.DataAccess
{
	public class Events
	{
		#region Constants
		private const string CREATE_SIGNALED_EVENT_SP = "CreateSignaledEvent";
		private const string DELETE_SIGNALED_EVENT_SP = "DeleteSignaledEvent";
		private const string CREATE_EVENT_SUBSCRIPTION_SP = "CreateEventSubscription";
		private const string DELETE_EVENT_SUBSCRIPTION_SP = "DeleteEventSubscription";
		private const string EVENT_SUBSCRIPTION_EXISTS_SP = "EventSubscriptionExists";
		private const string GET_SIGNALED_EVENTS_SP = "GetSignaledEvents";
		private const string GET_SIGNALED_SUBSCRIPTIONS_SP = "GetSignaledSubscriptions";
		private const string ADD_EVENT_SP = "AddEvent";
		// Asynch event call methods
		private const string GET_SIGNALED_EVENTS_AND_MARK_SP = "GetSignaledEventsAndMark";
		private const string CLEAR_SIGNALED_EVENTS_MARK_SP = "ClearSignalEventMark";
		private const string GET_SIGNALED_SUBSCRIPTIONS_ANDMARK_SP = "GetSignaledSubscriptionsAndMark";

		#endregion

		#region Conversion Methods
		private static SignaledEvent ConvertSQLDataReaderToEvent(DbDataReader dr)
		{
			long id = dr.GetInt64(0);
			// The category Guid is returned as an uppercase string, for example "3f2504e0-..."
			// becomes "3F2504E0-...", matching the form callers pass in.
			string eventCategoryID = dr.GetGuid(1).ToString().ToUpper();
			long eventID = dr.GetInt64(2);
			long entityID = dr.GetInt64(3);
			long databaseID = dr.GetInt64(4);
			// A DateTime from the reader has Unspecified kind, which ToLocalTime treats as UTC
			// before converting to the server's local time.
			DateTime signaledOn = dr.GetDateTime(5).ToLocalTime();
			string entityName = dr.GetSqlString(6).IsNull ? null : dr.GetSqlString(6).ToString();
			string entityType = dr.GetSqlString(7).IsNull ? null : dr.GetSqlString(7).ToString();
			string nvPairsString = dr.GetSqlString(8).IsNull ? null : dr.GetSqlString(8).ToString();
			// A null user envelope becomes an empty string, while the other nullable columns
			// become null.
			string userIDenvelope = dr.GetSqlString(9).IsNull ? string.Empty : dr.GetSqlString(9).ToString();
			string eventName = dr.GetSqlString(10).ToString();
			string eventCategoryDescription = dr.GetSqlString(11).IsNull ? null : dr.GetSqlString(11).ToString();
			string userAndPassword = dr.GetSqlString(12).IsNull ? null : dr.GetSqlString(12).ToString();
			string databaseName = dr.GetSqlString(13).ToString();

			NameValuePairs nvPairs = new NameValuePairs(nvPairsString);

			return new SignaledEvent(id, eventCategoryID, eventID, eventName, entityID, entityName, entityType, databaseID,
									databaseName, eventCategoryDescription, userAndPassword, signaledOn, nvPairs, userIDenvelope);
		}

		/// <summary>
		/// Reads ten columns by position; the subscription id comes last, at column 9, after the
		/// name columns.
		/// </summary>
		private static EventSubscription ConvertSQLDataReaderToEventSubscription(DbDataReader dr)
		{
			long eventID = dr.GetInt64(0);
			string eventCategoryID = dr.GetGuid(1).ToString().ToUpper();
			long entityID = dr.GetInt64(2);
			long databaseID = dr.GetInt64(3);
			long userID = dr.GetInt64(4);
			string databaseName = dr.GetSqlString(5).ToString();
			string entityName = dr.GetSqlString(6).IsNull ? null : dr.GetSqlString(6).ToString();
			string entityType = dr.GetSqlString(7).IsNull ? null : dr.GetSqlString(7).ToString();
			string eventName = dr.GetSqlString(8).IsNull ? null : dr.GetSqlString(8).ToString();
			long eventSubscriptionID = dr.GetInt64(9);

			return new EventSubscription(eventCategoryID, eventID, entityID, databaseID, databaseName, userID, 
													entityName, entityType, eventName, eventSubscriptionID);
		}

		#endregion 

		#region Private methods, used by others in this class
		/// <summary>
		/// Checks for an existing subscription with all six key values first and returns quietly if
		/// one exists, so repeated calls do not add duplicates.
		/// </summary>
		private static void _CreateSubscription(string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID)
		{
			bool exists = _SubscriptionExists(eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID);
			if (exists) return;
			
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(CREATE_EVENT_SUBSCRIPTION_SP);
			// new Guid throws FormatException for a malformed category id and
			// ArgumentNullException for null, before any database call.
			spSqlParams[0].Value = new Guid(eventCategoryID);
			spSqlParams[1].Value = eventID;
			spSqlParams[2].Value = entityID;
			spSqlParams[3].Value = databaseID;
			spSqlParams[4].Value = userID;
			spSqlParams[5].Value = eventSignaledID;

			SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_EVENT_SUBSCRIPTION_SP, spSqlParams);
		}


		private static void _DeleteSubscription(string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(DELETE_EVENT_SUBSCRIPTION_SP);
			spSqlParams[0].Value = new Guid(eventCategoryID);
			spSqlParams[1].Value = eventID;
			spSqlParams[2].Value = entityID;
			spSqlParams[3].Value = databaseID;
			spSqlParams[4].Value = userID;
			spSqlParams[5].Value = eventSignaledID;

			SqlAccess.ExecuteScalar(CommandType.StoredProcedure, DELETE_EVENT_SUBSCRIPTION_SP, spSqlParams);
		}

		private static bool _SubscriptionExists(string eventCategoryID, long eventID, long entityID, long databaseID, long userID, 
			long eventSignaledID)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(EVENT_SUBSCRIPTION_EXISTS_SP);
			spSqlParams[0].Value = new Guid(eventCategoryID);
			spSqlParams[1].Value = eventID;
			spSqlParams[2].Value = entityID;
			spSqlParams[3].Value = databaseID;
			spSqlParams[4].Value = userID;
			spSqlParams[5].Value = eventSignaledID;

			// The scalar result is unboxed to int, so the procedure must return an Int32 count;
			// any value above 0 counts as existing.
			int count = (int)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, EVENT_SUBSCRIPTION_EXISTS_SP, spSqlParams);
			return count > 0;
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// All members are static, and the private constructor keeps callers from creating
		/// instances.
		/// </summary>
		private Events()
		{
		}

		public static void SignalEvent(string eventCategoryID, long eventID, long entityID, long databaseID, long userIDthatCausedEvent,
										string entityName, string entityType, NameValuePairs nvPairs)
		{
			SignalEventAndNotifyUsers(eventCategoryID, eventID, entityID, databaseID, userIDthatCausedEvent, 
										entityName, entityType, nvPairs, null);
		}

		/// <summary>
		/// Parameters are assigned by a running index, so the nine values must stay in the
		/// procedure's parameter order.
		/// </summary>
		public static void SignalEventAndNotifyUsers(string eventCategoryID, long eventID, long entityID, long databaseID, long userIDthatCausedEvent,
													string entityName, string entityType, NameValuePairs nvPairs, ArrayList notifyUserIDs)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(CREATE_SIGNALED_EVENT_SP);

			// assign params
			int indexParms = 0;
			spSqlParams[indexParms++].Value = new Guid(eventCategoryID);
			spSqlParams[indexParms++].Value = eventID;
			spSqlParams[indexParms++].Value = entityID;
			spSqlParams[indexParms++].Value = databaseID;
			spSqlParams[indexParms++].Value = userIDthatCausedEvent;
			spSqlParams[indexParms++].Value = entityName;
			spSqlParams[indexParms++].Value = entityType;
			// A null nvPairs is stored as an empty string rather than as a database null.
			spSqlParams[indexParms++].Value = (nvPairs==null ? "" : nvPairs.SerializeToXML());
			spSqlParams[indexParms++].Value = Token.Encrypt(SystemPrincipal.CurrentPrincipal.Token, TokenType.Static);
						
			long generatedEventId = 0L;
            // The procedure must return the new signaled-event id as a bigint, or the unboxing to
            // long throws.
            generatedEventId = (long)SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CREATE_SIGNALED_EVENT_SP, spSqlParams);
		
			// if there are users that we are supposed to notify of this, create subscrition(s) for those users on the event about to be thrown.
			if (generatedEventId>0 && notifyUserIDs != null && notifyUserIDs.Count > 0)
			{
				for (int i=0; i<notifyUserIDs.Count; i++)
				{
					// Only boxed long values are used; a boxed int such as 5 fails this test,
					// asserts in debug builds and is skipped.
					if (notifyUserIDs[i] is long)
					{
						long userID = (long)notifyUserIDs[i];
						_CreateSubscription(eventCategoryID, eventID, entityID, databaseID, userID, generatedEventId);
					} 
					else Debug.Assert(false, "Must pass in only long integers for the user id's in the user id array!");
				}
			}
		}

        public static void DeleteSignalEvent(long eventID)
        {
            SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(DELETE_SIGNALED_EVENT_SP);

            // assign params
            int indexParms = 0;
            spSqlParams[indexParms++].Value = eventID;

            SqlAccess.ExecuteScalar(CommandType.StoredProcedure, DELETE_SIGNALED_EVENT_SP, spSqlParams);

        }

		/// <summary>
		/// The general subscription passes 0 as the signal id; the ForEventSignal variants pass a
		/// specific signaled-event id instead.
		/// </summary>
		public static void CreateSubscription(string eventCategoryID, long eventID, long entityID, long databaseID, long userID)
		{
			_CreateSubscription(eventCategoryID, eventID, entityID, databaseID, userID, 0);
		}

		public static void CreateSubscriptionForEventSignal(string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID)
		{
		    _CreateSubscription(eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID);
		}

		public static void DeleteSubscriptions(string eventCategoryID, long eventID, long entityID, long databaseID, long userID)
		{
			_DeleteSubscription(eventCategoryID, eventID, entityID, databaseID, userID, 0);
		}

		public static void DeleteSubscriptionForEventSignal(string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID)
		{
			_DeleteSubscription(eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID);
		}

		public static bool SubscriptionExists(string eventCategoryID, long eventID, long entityID, long databaseID, long userID)
		{
			return _SubscriptionExists(eventCategoryID, eventID, entityID, databaseID, userID, 0);
		}

		public static bool SubscriptionExistsForEventSignal(string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID)
		{
			return _SubscriptionExists(eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID);
		}
		#endregion

		#region Methods for event notification service processor
		/// <summary>
		/// The reader is disposed when the method returns. Every row of the single result set
		/// becomes a SignaledEvent, and an empty list is returned when there are none.
		/// </summary>
		public static ArrayList GetSignaledEventsAndMarkForProcess(string eventCategoryID)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(GET_SIGNALED_EVENTS_AND_MARK_SP);
			spSqlParams[0].Value = new Guid(eventCategoryID);

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_SIGNALED_EVENTS_AND_MARK_SP, spSqlParams))
			{
				ArrayList signaledEvents = new ArrayList();

				while (dr.Read())
					signaledEvents.Add(ConvertSQLDataReaderToEvent(dr));

				return signaledEvents;
			}
		}

		/// <summary>
		/// Takes the signaled-event id and clears its processing mark with one procedure call.
		/// </summary>
		public static void ClearMarkForProcessing(long eventID)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(CLEAR_SIGNALED_EVENTS_MARK_SP);
			spSqlParams[0].Value = eventID;
			SqlAccess.ExecuteScalar(CommandType.StoredProcedure, CLEAR_SIGNALED_EVENTS_MARK_SP, spSqlParams);
		}

		/// <summary>
		/// Reads up to three result sets from one call. The first two are both converted as
		/// subscriptions, and the third as events.
		/// </summary>
		public static SignaledSubscriptionsWithEvents GetSignaledSubscriptionsAndMarkForProcess(string eventCategoryID)
		{
			ArrayList subscriptions = new ArrayList();
			ArrayList events = new ArrayList();

			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(GET_SIGNALED_SUBSCRIPTIONS_ANDMARK_SP);
			spSqlParams[0].Value = new Guid(eventCategoryID);

			using (DbDataReader dr = SqlAccess.ExecuteReader(CommandType.StoredProcedure, GET_SIGNALED_SUBSCRIPTIONS_ANDMARK_SP, spSqlParams))
			{
				// fill up an array list with event subscriptions
				while (dr.Read())
					subscriptions.Add(ConvertSQLDataReaderToEventSubscription(dr));
				
				// if any event subscriptions were returned, also fetch the events that the subscriptions corresponded to
				if (dr.NextResult())
				{
					// The second result set is appended to the same subscriptions list as the
					// first.
					while (dr.Read())
						subscriptions.Add(ConvertSQLDataReaderToEventSubscription(dr));
				}

				// With no subscriptions NextResult is not called, so the events list stays empty.
				if (subscriptions.Count > 0 && dr.NextResult())
				{
					SignaledEvent evt = null;
					while (dr.Read())
					{
						evt = ConvertSQLDataReaderToEvent(dr);
						events.Add(evt);
					}
				}
				// Both lists are created at the top of the method, so the returned wrapper holds
				// them even when they are empty.
				SignaledSubscriptionsWithEvents subscripWithEvents = null;
				if (subscriptions != null)
				{
				    if (events == null)
				        throw new CoreException(CoreErrCodes.DatabaseError);
				    subscripWithEvents = new SignaledSubscriptionsWithEvents(subscriptions, events);
				}

				return subscripWithEvents;
			}	
		}

		/// <summary>
		/// Registers an event id and name under a category; the category string must parse as a
		/// Guid.
		/// </summary>
		public static void AddEvent(string eventCategoryID, long eventID, string eventName)
		{
			SqlParameter[] spSqlParams = SqlParameterCache.GetSpParameterSet(ADD_EVENT_SP);
			spSqlParams[0].Value = new Guid(eventCategoryID);
			spSqlParams[1].Value = eventID;
			spSqlParams[2].Value = eventName;

			SqlAccess.ExecuteScalar(CommandType.StoredProcedure, ADD_EVENT_SP, spSqlParams);
		}

		#endregion
	}
}
