/*
 * Serializable record of one signaled event: which event and category fired, for which entity and
 * knowledge vault, by which user and when, plus its extra name-value properties and a token
 * string. All values are set once in the constructor and exposed through read-only properties,
 * none of which has a setter; the only mutable part is the properties list, which is handed out as
 * is.
 */
using System;
using System.Collections;

namespace Connectivity.Core.Objects
{
    /// <summary>
    /// represents any event and associated data that has been signaled in the system
    /// </summary>
    [Serializable()]
    public class SignaledEvent
    {
        #region MEMBERS

        private long m_eventSignaledID;
        private string m_eventCategoryID;

        private long m_eventID;
        private string m_eventName;
        private long m_entityID;
        private string m_entityName;
        private string m_entityType;
        
        private long m_knowledgeVaultID;
        private string m_knowledgeVaultName;

        private string m_userFirstName;
        private string m_userLastName;
        private DateTime m_signaledTime;

        /// <summary>
        /// Holds the Pairs list taken from the NameValuePairs passed to the constructor, as an
        /// untyped ArrayList.
        /// </summary>
        private ArrayList m_properties;

        private string m_token;
        #endregion

        #region CONSTRUCTORS

        /// <summary>
        /// Stores each argument as given, without validation; properties must not be null, because
        /// its Pairs member is read here, while string arguments may be null and are returned as
        /// null.
        /// </summary>
        public SignaledEvent(
            long eventSignaledID,
            string eventCategoryID,
            long eventID,
            string eventName,
            long entityID,
            string entityName,
            string entityType,
            long knowledgeVaultID,
            string knowledgeVaultName,
            string userFirstName,
            string userLastName,
            DateTime signaledTime,
            NameValuePairs properties,
            string token)
        {
            m_eventSignaledID = eventSignaledID;
            m_eventCategoryID = eventCategoryID;

            m_eventID = eventID;
            m_eventName = eventName;
            m_entityType = entityType;
            m_entityID = entityID;
            m_entityName = entityName;

            m_knowledgeVaultID = knowledgeVaultID;
            m_knowledgeVaultName = knowledgeVaultName;

            m_userFirstName = userFirstName;
            m_userLastName = userLastName;

            m_signaledTime = signaledTime;
            m_properties = properties.Pairs;
            m_token = token;
        }
        #endregion

        #region PROPERTIES
        public long EventSignaledID
        {
            get { return m_eventSignaledID; }
        }

        public string EventCategoryID
        {
            get { return m_eventCategoryID; }
        }

        public long EventID
        {
            get { return m_eventID; }
        }

        public string EventName
        {
            get { return m_eventName; }
        }

        public long EntityID
        {
            get { return m_entityID; }
        }

        public string EntityName
        {
            get { return m_entityName; }
        }

        public string EntityType
        {
            get { return m_entityType; }
        }
        public long KnowledgeVaultID
        {
            get { return m_knowledgeVaultID; }
        }

        public string KnowledgeVaultName
        {
            get { return m_knowledgeVaultName; }
        }

        public string UserFirstName
        {
            get { return m_userFirstName; }
        }

        public string UserLastName
        {
            get { return m_userLastName; }
        }

        /// <summary>
        /// Exposed as SignaledDateTime although the field is m_signaledTime; the value is returned
        /// exactly as passed in, with no time zone conversion here.
        /// </summary>
        public DateTime SignaledDateTime
        {
            get { return m_signaledTime; }
        }

        /// <summary>
        /// Returns the token string exactly as given to the constructor; this class neither
        /// encrypts nor decrypts it.
        /// </summary>
        public string EncryptedToken
        {
            get { return m_token; }
        }

        /// <summary>
        /// Returns the stored list itself, so a caller that adds or removes items changes this
        /// event's properties.
        /// </summary>
        public ArrayList Properties
        {
            get { return m_properties; }
        }

        #endregion
    }
}
