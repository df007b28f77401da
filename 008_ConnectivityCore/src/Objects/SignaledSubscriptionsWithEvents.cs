/*
 * Serializable holder that pairs a list of signaled subscriptions with a list of signaled events,
 * storing both ArrayLists as passed.
 */
using System;
using System.Collections;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Contains an array of SignaledSubscription and an array of NewEvent
	/// </summary>
	[Serializable] 
	public class SignaledSubscriptionsWithEvents
	{
		private ArrayList m_signaledSubscriptions;
		private ArrayList m_signaledEvents;

		/// <summary>
		/// Neither list is checked or copied, so a null stays null and later changes by the caller
		/// show through the getters.
		/// </summary>
		public SignaledSubscriptionsWithEvents(ArrayList signaledSubscriptions, ArrayList signaledEvents) 
		{
			m_signaledSubscriptions = signaledSubscriptions;
			m_signaledEvents = signaledEvents;
		}

		public ArrayList SignaledSubscriptions
		{
			get {
				return m_signaledSubscriptions;
			}
		}

		public ArrayList SignaledEvents
		{
			get 
			{
				return m_signaledEvents;
			}
		}
	}
}
