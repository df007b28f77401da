/*
 * Groups signaled subscriptions and their events in three Hashtables: by user id, by subscription,
 * and by subscription plus user token. It also builds a string key from an event's identifying
 * fields. Each table starts empty and can be read or replaced whole through its property. Getters
 * return the stored instance itself, so changes a caller makes to a returned table are seen by
 * every other holder of this object.
 */
using System.Collections;
using System.Data.SqlClient;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;


namespace Connectivity.Core.Job.EventMonitor
{
	public class SignaledSubscriptionData
	{

		/// <summary>
		/// Hashtable (userId --> [SignaledSubscription]
		/// UserIdToSignaledSubsc
		/// </summary>
		protected Hashtable m_userId_signaledSubsc = new Hashtable();

		/// <summary>
		/// (signaledSubscription --> NewEvent)
		/// SignaledSubscToSignaledEvent
		/// </summary>
		protected Hashtable m_signaledSubsc_signaledEvent = new Hashtable();
		
		/// <summary>
		/// (signaledSubscription+userToken --> [NewEvent])
		/// Clubs subscriptions and events according to user
		/// SignaledSubscToUserToken
		/// </summary>
		protected Hashtable m_usertoken_signaledEvent = new Hashtable();
		
		
		public SignaledSubscriptionData()
		{
		}


		#region Properties
		public Hashtable UserIdToSignaledSubsc
		{
			get
			{
				return this.m_userId_signaledSubsc;
			}
			set
			{
				this.m_userId_signaledSubsc = value;
			}
		}

		public Hashtable SignaledSubscToSignaledEvent
		{
			get
			{
				return this.m_signaledSubsc_signaledEvent;
			}
			set
			{
				this.m_signaledSubsc_signaledEvent = value;
			}
		}
		
		/// <summary>
		/// This property reads and writes m_usertoken_signaledEvent, the table keyed by
		/// subscription plus user token.
		/// </summary>
		public Hashtable SignaledSubscToUserToken
		{
			get
			{
				return this.m_usertoken_signaledEvent;
			}
			set
			{
				this.m_usertoken_signaledEvent = value;
			}
		}

		#endregion
		
		
		/// <summary>
		/// Joins the four values with hyphens in the given order, so category "C", event 5, entity
		/// 7 and vault 9 give "C-5-7-9". A null category adds nothing, so the key then starts with
		/// "-".
		/// </summary>
		public static string GetHashKey(string eventCategoryID, long eventID, long entityID, long kVaultID)
		{
			return eventCategoryID + "-" + eventID + "-" + entityID + "-" + kVaultID;
		}
	}
}
