using System;
using System.Web;
using System.Collections;
using System.Security.Principal;

using Connectivity.Core;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Security;
using Connectivity.Core.Util;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// EventService supplies methods for firing, retreiving and 
	/// subscribing for Events.
	/// </summary>
	/// 
	[Service()]
	public class EventService : ContextBoundObject
	{
		/// <summary>
		/// Deletes the singaled event row.
		/// </summary>
		/// <param name="eventId">Id of the signaled event row.</param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void DeleteSignaledEvent( long eventId )
		{
		    //no permissions to check for this event, we are an internal method
			Events.DeleteSignalEvent(eventId);
		}

		/// <summary>
		/// Get all signaled subscriptions and marks all found subs for processing.
		/// The method retrieves all EventSignalSubscritpion with the given eventCategoryId
		/// where the associated event is not mark for processing and it also check gainst other each subscription is not mark for processing.
		/// The returned structure contains the list of signaled subscriptions and the value of each event.
		/// </summary>
		/// <param name="eventCategoryID">Event Category based on which subscriptions are selected</param>
		/// <returns>SignaledSubscriptionsWithEvents Instance</returns>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public SignaledSubscriptionsWithEvents GetSignaledSubscriptionsAndMarkForProcess( string eventCategoryID )
		{
			return (Events.GetSignaledSubscriptionsAndMarkForProcess( eventCategoryID ));
		}

		/// <summary>
		/// Signals an event using transaction.
		/// </summary>
		/// <param name="eventCategoryID">Event Category for the signaled event.</param>
		/// <param name="eventID">Event Id for the signaled event.</param>
		/// <param name="entityID">Entity Id associated with the signaled event.</param>
		/// <param name="databaseID">Database Id of entity Id associated with the signaled event.</param>
		/// <param name="userID">User Id who singaled the event.</param>
		/// <param name="entityName">Entity name associated with the signaled event.</param>
		/// <param name="entityType">Entity Type associated with the singaled event.</param>
		/// <param name="properties">Event related Properties associated with the signaled event. Can be null.</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void SignalEvent( string eventCategoryID, long eventID, long entityID, long databaseID, long userID, 
			string entityName, string entityType, NameValuePairs properties )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty
				|| entityName == null || entityName.Trim() == string.Empty
				|| entityType == null || entityType.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			Events.SignalEvent(eventCategoryID, eventID, entityID, databaseID, userID, entityName, entityType, properties);
		}

		/// <summary>
		/// Clears the Marked For Processing state of all signaled events that are marked for processing.
		/// </summary>
		/// <param name="eventID">Id of the signaled event.</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void ClearMarkForProcessing( long eventID )
		{
			Events.ClearMarkForProcessing(eventID);
		}

		/// <summary>
		/// Get all signaled events and marks all found events for processing.
		/// The method retrieves all signaled events with the given eventCategoryId
		/// and where the events are not mark for processing.
		/// </summary>
		/// <param name="eventCategoryID">Event Category based on which events are retrieved.</param>
		/// <returns>ArrayList of Signaled Events</returns>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public ArrayList GetSignaledEventsAndMarkForProcess( string eventCategoryID )
		{
			return (Events.GetSignaledEventsAndMarkForProcess( eventCategoryID ));
		}

		/// <summary>
		/// Signals an event using transaction and also notifies specified users of the signaled events via email..
		/// </summary>
		/// <param name="eventCategoryID">Event Category for the signaled event.</param>
		/// <param name="eventID">Event Id for the signaled event.</param>
		/// <param name="entityID">Entity Id associated with the signaled event.</param>
		/// <param name="databaseID">Database Id of entity Id associated with the signaled event.</param>
		/// <param name="userID">User Id who singaled the event.</param>
		/// <param name="entityName">Entity name associated with the signaled event.</param>
		/// <param name="entityType">Entity Type associated with the singaled event.</param>
		/// <param name="properties">Event related Properties associated with the signaled event. Can be null.</param>
		/// <param name="notifyUserIDs">The list of User IDs who should be notified when the event is signaled.</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void SignalEventAndNotifyUsers( string eventCategoryID, long eventID, long entityID, long databaseID, long userID, 
			string entityName, string entityType, NameValuePairs properties, ArrayList notifyUserIDs )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty
				|| entityName == null || entityName.Trim() == string.Empty
				|| entityType == null || entityType.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			Events.SignalEventAndNotifyUsers(eventCategoryID, eventID, entityID, databaseID, userID, entityName, entityType, properties, notifyUserIDs);
		}

		/// <summary>
		/// Determines whether a particular subscription exists.
		/// Checks for existence of an entry for the given UserID and EventId in the event_sub_xref table.
		/// </summary>
		/// <param name="eventCategoryID">User subscribed Event Category</param>
		/// <param name="eventID">User subscribed Event ID</param>
		/// <param name="entityID">User subscribed Entity ID</param>
		/// <param name="databaseID">User subscribed Entity Database ID</param>
		/// <param name="userID">Subscribing User ID</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public bool SubscriptionExists( string eventCategoryID, long eventID, long entityID, long databaseID, long userID )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			return Events.SubscriptionExists( eventCategoryID, eventID, entityID, databaseID, userID );
		}

		/// <summary>
		/// Determines whether an eventsignal specific subscription exists.
		/// Checks for existence of an entry for the given UserID and EventId in the event_sub_xref table.
		/// </summary>
		/// <param name="eventCategoryID">User subscribed Event Category</param>
		/// <param name="eventID">User subscribed Event ID</param>
		/// <param name="entityID">User subscribed Entity ID</param>
		/// <param name="databaseID">User subscribed Entity Database ID</param>
		/// <param name="userID">Subscribing User ID</param>
		/// <param name="eventSignaledID">Event Signaled ID</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public bool SubscriptionExistsForEventSignal( string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			return Events.SubscriptionExistsForEventSignal( eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID );
		}

		/// <summary>
		/// Creates a subscription.
		/// This function inserts an event subscription for the given user, entity and eventcategory.  It is 
		/// created only if it does not already exist.
		/// </summary>
		/// <param name="eventCategoryID">User subscribed Event Category</param>
		/// <param name="eventID">User subscribed Event ID</param>
		/// <param name="entityID">User subscribed Entity ID</param>
		/// <param name="databaseID">User subscribed Entity Database ID</param>
		/// <param name="userID">Subscribing User ID</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void CreateSubscription( string eventCategoryID, long eventID, long entityID, long databaseID, long userID )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			bool found = Events.SubscriptionExists( eventCategoryID, eventID, entityID, databaseID, userID );
			if (found)
			{
				return;
			}
			Events.CreateSubscription( eventCategoryID, eventID, entityID, databaseID, userID );
		}

		/// <summary>
		/// Creates a subscription for an event signal.
		/// This function inserts an event subscription for the given user, entity and eventcategory.  It is 
		/// created only if it does not already exist.
		/// </summary>
		/// <param name="eventCategoryID">User subscribed Event Category</param>
		/// <param name="eventID">User subscribed Event ID</param>
		/// <param name="entityID">User subscribed Entity ID</param>
		/// <param name="databaseID">User subscribed Entity Database ID</param>
		/// <param name="userID">Subscribing User ID</param>
		/// <param name="eventSignaledID">Event Signaled ID</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void CreateSubscriptionForEventSignal( string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			bool found = Events.SubscriptionExistsForEventSignal( eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID );
			if (found)
			{
				return;
			}
			Events.CreateSubscriptionForEventSignal( eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID );
		}

		/// <summary>
		/// Delete a subscription for an event signal
		/// …The method removes row from event_sig_sub_xref.VDF where the subscription id matches the passed in subscription id. 
		/// Row may or may not be present
		/// </summary>
		/// <param name="eventCategoryID">User subscribed Event Category</param>
		/// <param name="eventID">User subscribed Event ID</param>
		/// <param name="entityID">User subscribed Entity ID</param>
		/// <param name="databaseID">User subscribed Entity Database ID</param>
		/// <param name="userID">Subscribing User ID</param>
		/// <param name="eventSignaledID">Event Signaled ID</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void DeleteSubscriptionForEventSignal( string eventCategoryID, long eventID, long entityID, long databaseID, long userID, long eventSignaledID )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			Events.DeleteSubscriptionForEventSignal( eventCategoryID, eventID, entityID, databaseID, userID, eventSignaledID );
		}

		/// <summary>
		/// Deletes all the subscriptions matching the criteria for the given user.
		/// </summary>
		/// <param name="eventCategoryID">User subscribed Event Category</param>
		/// <param name="eventID">User subscribed Event ID</param>
		/// <param name="entityID">User subscribed Entity ID</param>
		/// <param name="databaseID">User subscribed Entity Database ID</param>
		/// <param name="userID">Subscribing User ID</param>
		[ServiceAPI(TransactionReqs.RequiresNew, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
		public void DeleteSubscriptions( string eventCategoryID, long eventID, long entityID, long databaseID, long userID )
		{
			if (eventCategoryID == null || eventCategoryID.Trim() == string.Empty)
			{
				throw new CoreException(CoreErrCodes.IllegalNullParam);
			}
			Events.DeleteSubscriptions(eventCategoryID, eventID, entityID, databaseID, userID );
		}
	}
}
