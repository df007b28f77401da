/*
 * Runs one pass of a subscription job: fetches signaled subscriptions and events for each category
 * a subclass supports, groups the subscriptions per user and lets the subclass act on each group.
 * Events attach to subscriptions through a key built from category, event, entity and vault ids.
 * Each group runs under a principal from an encrypted event token when one is present. The
 * subclass reports the event ids it could not handle; those are unmarked for a later run and the
 * rest of the group is deleted.
 */
using System;
using System.Collections;
using System.Resources;
using System.Diagnostics;

using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Security;


namespace Connectivity.Core.Job.EventMonitor
{
	public abstract class ProcessSignaledSubscriptionsBase : IJobHandler
	{
        public Guid Id
        {
            get { return JobId; }
        }

		protected abstract Guid JobId {get;}
		/// <summary>
		/// The category ids queried in GetSignalSubscriptions; an empty list means a pass finds
		/// nothing.
		/// </summary>
		protected abstract ArrayList SupportedCategories {get;}

		protected EventService m_eventService = new EventService();

        public ProcessSignaledSubscriptionsBase()
		{
        }

        #region IJobHandler Members
        public void Execute()
        {
			SignaledSubscriptionsWithEvents subscWithEvents = GetSignalSubscriptions();
			if (subscWithEvents != null)
			{
                int subscCount = subscWithEvents.SignaledSubscriptions.Count;

                Trace.WriteLineIf(JobService.TraceSwitch.TraceVerbose, "Signaled Subscriptions for New Events: " + subscCount);
				if (subscCount > 0)
				{
                    // Returns null when either the subscriptions or the events are empty, so such
                    // a pass neither acts nor cleans up.
                    SignaledSubscriptionData packagedData = RepackageEventData(subscWithEvents);
                    if (packagedData == null) { return; }

                    Hashtable userIdToSignaledSubscrips = packagedData.UserIdToSignaledSubsc;
                    
                    IDictionaryEnumerator EnumSubscriptions = userIdToSignaledSubscrips.GetEnumerator();
                    while (EnumSubscriptions.MoveNext())
                    {
                        ArrayList subscWithSameUserId = (ArrayList)EnumSubscriptions.Value;

                        if (subscWithSameUserId.Count >= 1)
                        {
                            // The token is looked up only by the first subscription's key, so the
                            // whole user group runs under the identity from that key's first
                            // event.
                            EventSubscription subscrip = (EventSubscription)subscWithSameUserId[0];
                            string hashKey = SignaledSubscriptionData.GetHashKey(subscrip.EventCategoryID,
                                                                                 subscrip.EventID,
                                                                                 subscrip.EntityID,
                                                                                 subscrip.KnowledgeVaultID);
                            Token encryptToken = null;
                            string tokenString = (string)packagedData.SignaledSubscToUserToken[hashKey];
                            if (tokenString != string.Empty)
                            {
                                encryptToken = Token.Decrypt(tokenString, TokenType.Static);
                            }

                            ArrayList unhandledEventids = null;
                            // A principal built from a token lasts through both the action and the
                            // cleanup. When the value is null, the using block disposes nothing.
                            using (SystemPrincipal principal = (encryptToken != null)
                                                             ? SystemPrincipal.Assign(encryptToken)
                                                             : null)//assign user if token is available other wise it will be service
                            {
                                ExecuteSubscriptionAction(subscWithSameUserId, 
                                                          packagedData.SignaledSubscToSignaledEvent, 
                                                          out unhandledEventids);

                                // Cleanup covers the events under every key in the group.
                                ArrayList groupEvents = new ArrayList();
                                foreach (EventSubscription groupSubscrip in subscWithSameUserId)
                                {
                                    string groupKey = SignaledSubscriptionData.GetHashKey(groupSubscrip.EventCategoryID,
                                                                                          groupSubscrip.EventID,
                                                                                          groupSubscrip.EntityID,
                                                                                          groupSubscrip.KnowledgeVaultID);
                                    ArrayList keyEvents = (ArrayList)packagedData.SignaledSubscToSignaledEvent[groupKey];
                                    if (keyEvents != null)
                                    {
                                        groupEvents.AddRange(keyEvents);
                                    }
                                }
                                CleanupSubscription(subscWithSameUserId, 
                                                    groupEvents, 
                                                    unhandledEventids);
                            }
                        }
                    }     
				}
			}
        }

        #endregion IJobHandler Members

        private void ClearMarkForUnhandledEvents(ArrayList unhandledEventsids)
        {
            foreach (long iEventSignaledId in unhandledEventsids)
            {
                m_eventService.ClearMarkForProcessing(iEventSignaledId);
            }
        }
        /// <summary>
        /// Order matters: unhandled ids are unmarked first so a later pass fetches them again; then
        /// subscriptions and events whose signaled id is not unhandled are deleted. Example: with
        /// events 7 and 9 and unhandled {9}, event 7 and its subscription are deleted and 9 is
        /// kept.
        /// </summary>
        private void CleanupSubscription(ArrayList signalSubscriptions, ArrayList signalEvents, ArrayList unhandledEventsids)
        {
            ClearMarkForUnhandledEvents(unhandledEventsids);

            foreach (EventSubscription subscription in signalSubscriptions)
            {
                if (!unhandledEventsids.Contains(subscription.EventSignaledID))
                {
                    m_eventService.DeleteSubscriptionForEventSignal(subscription.EventCategoryID,
                                                                    subscription.EventID,
                                                                    subscription.EntityID,
                                                                    subscription.KnowledgeVaultID,
                                                                    subscription.UserID,
                                                                    subscription.EventSignaledID);
                }
            }
            foreach (SignaledEvent anEvent in signalEvents)
            {
                if (!unhandledEventsids.Contains(anEvent.EventSignaledID))
                {
                    m_eventService.DeleteSignaledEvent(anEvent.EventSignaledID);
                }
            }
        }
        /// <summary>
        /// Each category call also marks what it returns for processing; the combined result is
        /// never null but may be empty.
        /// </summary>
        private SignaledSubscriptionsWithEvents GetSignalSubscriptions()
        {
            ArrayList subscriptions = new ArrayList();
            ArrayList events = new ArrayList();
            foreach (string supportedCategory in SupportedCategories)
            {
                SignaledSubscriptionsWithEvents subscWithEvents = m_eventService.GetSignaledSubscriptionsAndMarkForProcess(supportedCategory);
                subscriptions.AddRange(subscWithEvents.SignaledSubscriptions);
                events.AddRange(subscWithEvents.SignaledEvents);
            }
            return new SignaledSubscriptionsWithEvents(subscriptions, events);
        }

        private SignaledSubscriptionData RepackageEventData(SignaledSubscriptionsWithEvents  sigSubscWithEvents)
        {
            if (sigSubscWithEvents == null) { return null;}
            
            int subscriptionCount = sigSubscWithEvents.SignaledSubscriptions.Count;
            int eventCount = sigSubscWithEvents.SignaledEvents.Count;
            if (subscriptionCount < 1 || eventCount < 1)
            {
                return null;
            }

            SignaledSubscriptionData data = new SignaledSubscriptionData();
            Hashtable userIdToSignaledSubscrips = data.UserIdToSignaledSubsc;
            Hashtable signalSubscToSignalledEvent = data.SignaledSubscToSignaledEvent;
            Hashtable signaledSubscToUserToken = data.SignaledSubscToUserToken;

            for (int i = 0; i < subscriptionCount; i++)
            {
                EventSubscription eventSubscrip = (EventSubscription)sigSubscWithEvents.SignaledSubscriptions[i];
                if (!userIdToSignaledSubscrips.ContainsKey(eventSubscrip.UserID))
                {
                    userIdToSignaledSubscrips.Add(eventSubscrip.UserID, new ArrayList());
                }
                // Within one user's list, duplicates by the four key ids are dropped; an event
                // list exists only for keys that have a subscription.
                if (!ArrayContainsSubscription((ArrayList)userIdToSignaledSubscrips[eventSubscrip.UserID], eventSubscrip))
                {
                    ((ArrayList)userIdToSignaledSubscrips[eventSubscrip.UserID]).Add(eventSubscrip);

                    string hashKey = SignaledSubscriptionData.GetHashKey(eventSubscrip.EventCategoryID,
                                                                         eventSubscrip.EventID,
                                                                         eventSubscrip.EntityID,
                                                                         eventSubscrip.KnowledgeVaultID);
                    if (!signalSubscToSignalledEvent.ContainsKey(hashKey))
                    {
                        signalSubscToSignalledEvent.Add(hashKey, new ArrayList());
                    }
                }
            }

            for (int i = 0; i < eventCount; i++)
            {
                SignaledEvent anEvent = (SignaledEvent)sigSubscWithEvents.SignaledEvents[i];
                string hashKey = SignaledSubscriptionData.GetHashKey(anEvent.EventCategoryID,
                                                                     anEvent.EventID,
                                                                     anEvent.EntityID,
                                                                     anEvent.KnowledgeVaultID);
                // Events whose key has no subscription are not attached, but they still add a
                // token entry below.
                if (signalSubscToSignalledEvent.ContainsKey(hashKey))
                {
                    ((ArrayList)signalSubscToSignalledEvent[hashKey]).Add(anEvent);
                }

                // The first event seen for a key sets that key's token; later events with the same
                // key leave it as it is.
                if (!signaledSubscToUserToken.ContainsKey(hashKey))
                {
                    signaledSubscToUserToken.Add(hashKey, anEvent.EncryptedToken);
                }
            }

            return data;
        }

        /// <summary>
        /// Compares only the four key ids, since each list already belongs to one user.
        /// </summary>
        private bool ArrayContainsSubscription(ArrayList aList, EventSubscription eventSubsc)
        {
            if (aList == null || aList.Count < 1) { return false; }

            foreach (EventSubscription anEventSubsc in aList)
            {
                if (anEventSubsc.EventCategoryID == eventSubsc.EventCategoryID &&
                    anEventSubsc.EventID == eventSubsc.EventID &&
                    anEventSubsc.EntityID == eventSubsc.EntityID &&
                    anEventSubsc.KnowledgeVaultID == eventSubsc.KnowledgeVaultID)
                {
                    return true;
                }
            }
            return false;
        }
        /// <summary>
        /// Implementations must assign unhandledEventsids; CleanupSubscription deletes every event
        /// id left out of it.
        /// </summary>
        protected abstract void ExecuteSubscriptionAction(ArrayList EventSubscriptions, Hashtable signaltoEvent, out ArrayList unhandledEventsids);
	}
}
