using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Encapsulates information for an EADE event subscription
	/// </summary>
	[Serializable()]
	public class EventSubscription
	{
		/// <summary>
		/// The category id is a string while the other ids are long integers.
		/// </summary>
		private string m_eventCategoryID;
		private long m_eventID;
		private long m_entityID;
		/// <summary>
		/// The vault id and name are stored separately; nothing here checks that they refer to the
		/// same vault.
		/// </summary>
		private long m_knowledgeVaultID;
		private string m_knowledgeVaultName;
		private long m_userID;
		/// <summary>
		/// User name and email are copied in when the subscription is built, so later changes to
		/// the user are not reflected.
		/// </summary>
		private string m_userFirstName;
		private string m_userLastName;
		private string m_userEmail;
		/// <summary>
		/// The signaled event id is kept apart from EventID and can differ from it.
		/// </summary>
		private long m_eventSignaledID;


		/// <summary>
		/// Constructor for an EventSubscription object
		/// </summary>
		/// <param name="eventCategoryID">Gets the global identifier for the EventCategory being subscribed to</param>
		/// <param name="eventID">Gets the global identifier for the Event being subscribed to</param>
		/// <param name="entityID">Gets the entity identifier for the source of an event being subscribed to</param>
		/// <param name="knowledgeVaultID">Gets the KnowledgeVault identifier for the Event being subscribed to</param>
		/// <param name="knowledgeVaultName">Gets the KnowledgeVault name for the KnowldegeVault ID saved to datastore</param>
		/// <param name="userID">Gets the User identifier for the Event subscriber</param>
		/// <param name="userFirstName">Gets the User's fist name for the Event subscriber</param>
		/// <param name="userLastName">Gets the User's last name for the Event subscriber</param>
		/// <param name="userEmail">Gets the User's email for the Event subscriber</param>
		/// <param name="eventSignaledID">Gets the global identifier for the event that will be signaled.</param>
		public EventSubscription(string eventCategoryID, long eventID, long entityID, long knowledgeVaultID,string knowledgeVaultName, long userID, string userFirstName, 
			string userLastName, string userEmail, long eventSignaledID)
		{
			// Values are stored as given; nulls are not checked.
			m_eventCategoryID = eventCategoryID;
			m_eventID = eventID;
			m_entityID = entityID;
			m_knowledgeVaultID = knowledgeVaultID;
			m_knowledgeVaultName = knowledgeVaultName;
			m_userID = userID;
			m_userFirstName = userFirstName;
			m_userLastName = userLastName;
			m_userEmail = userEmail;
			m_eventSignaledID = eventSignaledID;
		}		

		/// <summary>
		/// Gets the identifier for the EventCategory being subscribed to
		/// </summary>
		public string EventCategoryID
		{
			get { return m_eventCategoryID; }
		}

		/// <summary>
		/// Gets the identifier for the Event
		/// </summary>
		public long EventID
		{
			get { return m_eventID; }
		}

		/// <summary>
		/// Gets the EntityID for the Event
		/// </summary>
		public long EntityID
		{
			get { return m_entityID; }
		}

		/// <summary>
		/// Gets the knowledge vault that triggered the Event
		/// </summary>
		public long KnowledgeVaultID
		{
			get { return m_knowledgeVaultID; }
		}

		/// <summary>
		/// Gets the knowledge vault that triggered the Event
		/// </summary>
		public string KnowledgeVaultName
		{
			get { return m_knowledgeVaultName; }
		}

		/// <summary>
		/// Gets the identifier for the User associated with the Event
		/// </summary>
		public long UserID
		{
			get { return m_userID; }
		}
	
		/// <summary>
		/// Gets the User's first name for the Event
		/// </summary>
		public string UserFirstName
		{
			get { return m_userFirstName; }
		}
	
		/// <summary>
		/// Gets the User's last name for the Event
		/// </summary>
		public string UserLastName
		{
			get { return m_userLastName; }
		}
	
		/// <summary>
		/// Gets the User's email for the Event
		/// </summary>
		public string UserEmail
		{
			get { return m_userEmail; }
		}

		/// <summary>
		/// Gets the identifier for the specific event
		/// </summary>
		public long EventSignaledID
		{
			get { return m_eventSignaledID; }
		}
	}
}
