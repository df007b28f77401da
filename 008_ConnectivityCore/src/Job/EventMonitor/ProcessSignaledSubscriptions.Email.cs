/*
 * Sends one summary email per user for signaled events, built by pluggable handlers. The
 * constructor creates the handler types named in the eventEmailHandlers configuration section and
 * maps each category id a handler declares to that handler; these ids become the categories the
 * base job queries. For each user group, ExecuteSubscriptionAction asks the category's handler for
 * one body per event, joins the bodies under a header from the assembly's resources and sends a
 * single message. Events with no handler, a failed body or a failed send go back as unhandled, so
 * the base class keeps them.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Text;
using System.Resources;
using System.Reflection;
using System.Diagnostics;

using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Security;

namespace Connectivity.Core.Job.EventMonitor
{
	public class ProcessSignalSubscriptionsEmail : ProcessSignaledSubscriptionsBase 
	{
	
        #region Declaration

        public const string kSectionGroup = "connectivity.core.job.eventmonitor/";
        public const string kMonitorSection_Handlers = "eventEmailHandlers";

        private Guid m_id = new Guid("2695F9B4-9D64-4405-921E-14F7A9A0916C");
        
        /// <summary>
        /// Keys are category Guids as uppercase strings; the first handler to claim a category
        /// keeps it.
        /// </summary>
        private Hashtable m_eventCategoryIdsToHandlers = new Hashtable();

        private System.Resources.ResourceManager m_resourceMgr = new System.Resources.ResourceManager(
                                                                         "Connectivity.Core.Job.EventMonitor.Resource",
                                                                         System.Reflection.Assembly.GetExecutingAssembly());
        private string m_Email_Subject = string.Empty;
        private string m_Email_Body_1  = string.Empty;
        private string m_Email_Body_2  = string.Empty;
        private Connectivity.Core.Services.EmailService m_emailServer;
        /// <summary>
        /// Created on first use, so an instance that never sends never creates an EmailService.
        /// </summary>
        private Connectivity.Core.Services.EmailService EmailService
        {
            get
            {
            if (m_emailServer == null)
                {
                    m_emailServer = new EmailService();
                }
                return m_emailServer;
            }
        }
        #endregion Declaration

        #region IJobHandler Implementation

        protected override Guid JobId
        {
            get { return m_id; }
        }
        protected override ArrayList SupportedCategories
        {
            // Returns a copy of the keys, so the base job cannot change the handler map through
            // it.
            get { return new ArrayList(m_eventCategoryIdsToHandlers.Keys); }
        }

        #endregion IJobHandler Implementation

		#region Constructors

        /// <summary>
        /// Handlers load first so SupportedCategories is filled before any Execute; the resource
        /// strings are read once per instance.
        /// </summary>
        public ProcessSignalSubscriptionsEmail()
		{
            LoadEmailHandlers();
            m_Email_Subject = m_resourceMgr.GetString("Email_Subject");
            m_Email_Body_1  = m_resourceMgr.GetString("Email_Body_1");
            m_Email_Body_2  = m_resourceMgr.GetString("Email_Body_2");
        }

		#endregion Constructors

        #region ProcessSignaledSubscriptionsBase Overrides
        protected override void ExecuteSubscriptionAction(ArrayList eventSubscArray, 
                                                          Hashtable signaledSubsc_signaledEvent, 
                                                          out ArrayList unhandledEventids) 
        {
            unhandledEventids = new ArrayList();

            // to be used after the iteration
            string firstName = string.Empty;
            string lastName = string.Empty;
            string email = string.Empty;
            StringBuilder strEmailBody = new StringBuilder();
            ArrayList handledEventids = new ArrayList();
            foreach (EventSubscription eventSubsc in eventSubscArray)
            {
                EventEmailHandler hdlr = EmailHandlerForEventCategoryId(eventSubsc.EventCategoryID);

                // The address and the names take the first value found with any length, in group
                // order.
                if (email.Length < 1)
                {
                    email = eventSubsc.UserEmail;
                }
                if (firstName.Length < 1)
                {
                    firstName = eventSubsc.UserFirstName;
                }
                if (lastName.Length < 1)
                {
                    lastName = eventSubsc.UserLastName;
                }

                string hashKey = SignaledSubscriptionData.GetHashKey(eventSubsc.EventCategoryID,
                                                                     eventSubsc.EventID,
                                                                     eventSubsc.EntityID,
                                                                     eventSubsc.KnowledgeVaultID);
                ArrayList signaledEvents = new ArrayList();
                if (signaledSubsc_signaledEvent[hashKey] != null)
                {
                    signaledEvents = (ArrayList)signaledSubsc_signaledEvent[hashKey];
                    if (signaledEvents.Count >= 1)
                    {
                        // With no handler, every event under this key is reported unhandled and
                        // the loop moves on to the next subscription.
                        if (hdlr == null)
                        {
                            // these events will have to be marked for processing
                            foreach (SignaledEvent signaledEvent in signaledEvents)
                            {
                                unhandledEventids.Add(signaledEvent.EventSignaledID);
                            }
                            continue;
                        }
                        foreach (SignaledEvent signaledEvent in signaledEvents)
                        {
                            string emailBdy = string.Empty;
                            try
                            {
                                // A handler that throws affects only this event: it is traced and
                                // reported unhandled, and the other events go on.
                                emailBdy = hdlr.EmailBodyForEvent(eventSubsc, signaledEvent);
                            }
                            catch (Exception error)
                            {
                                Trace.WriteLineIf(JobService.TraceSwitch.TraceInfo,
                                                  new Exception("Connectivity.Core.Job.EventMonitor.EventEmailDispatcher - "+
                                                                "EmailSignaledSubscriptions" + Environment.NewLine, error).ToString()); 

                                unhandledEventids.Add(signaledEvent.EventSignaledID);
                                continue;
                            }

                            // Counts as handled even when the body is empty; such an event adds no
                            // text but is deleted by the base cleanup unless the send fails.
                            handledEventids.Add(signaledEvent.EventSignaledID);
                            if ((emailBdy != null) && (emailBdy.Length > 0))
                            {
                                strEmailBody.Append("\n\n");
                                strEmailBody.Append(emailBdy);
                            }
                        }
                    }
                }
            }
            
            // now will send a single email
            {
                // Nothing is sent without an address or body text; the handled ids then stay out
                // of the unhandled list.
                if ((email != null) && (email.Length > 0))
                {
                    if (strEmailBody.Length > 0)
                    {
                        EventSubscription eventSubsc = (EventSubscription)eventSubscArray[0];

                        string strEmailSubject = m_Email_Subject;
                        
                        // Message layout: Email_Body_1, a blank line, Email_Body_2 with the
                        // formatted user name, then each event body after a blank line.
                        string emailBoby = m_Email_Body_1 + "\n\n";
                        emailBoby       += m_Email_Body_2 + " ";
                        emailBoby       += Utilities.FormattedUserName(firstName, lastName);
                        try
                        {
                            // On a send error the events put into the mail are reported unhandled,
                            // so they are kept for a later run.
                            EmailService.Send(email, strEmailSubject, (emailBoby + strEmailBody.ToString()), 0, null);
                        }
                        catch (Exception error)
                        {
                            Trace.WriteLineIf(JobService.TraceSwitch.TraceInfo,
                                              new Exception("Connectivity.Core.Job.EventMonitor.EventEmailDispatcher - "+
                                                            "EmailSignaledSubscriptions" + Environment.NewLine, error).ToString());
                            unhandledEventids.AddRange(handledEventids);
                        }
                    }                    
                }
            }
        }
        #endregion ProcessSignaledSubscriptionsBase Overrides
        private EventEmailHandler EmailHandlerForEventCategoryId(string eventCategoryId)
        {
            // Looks up the subscription's category id exactly as given, so it matches only an id
            // in the same uppercase form as the keys.
            return m_eventCategoryIdsToHandlers[eventCategoryId] as EventEmailHandler;
        }
        private void LoadEmailHandlers()
        { 
            // The section's Hashtable values are type names; a missing or empty section leaves no
            // categories.
            Hashtable monitorHandlerNodes = (Hashtable)ConfigurationManager.GetSection(kSectionGroup+kMonitorSection_Handlers);

            if ((monitorHandlerNodes == null) || (monitorHandlerNodes.Count < 1)) { return; }

            EventEmailHandler emailHandler;
            foreach (string anEmailHandlerType in monitorHandlerNodes.Values)
            {
                try 
                {
                    // Type.GetType with true throws when the type cannot be found; each failure is
                    // traced and skipped, so the other handlers still load.
                    emailHandler = (EventEmailHandler)Activator.CreateInstance(Type.GetType(anEmailHandlerType, true));
                    MapEventIdsToHandlers(emailHandler);
                }
                catch (Exception error)
                {
                    Trace.WriteLineIf(JobService.TraceSwitch.TraceInfo,
                                      new Exception("Connectivity.Core.Job.EventMonitor.EventEmailDispatcher - "+
                                                    "LoadEmailHandlers" + Environment.NewLine, error).ToString()); 
                }
            }
        }
        private void MapEventIdsToHandlers(EventEmailHandler hdlr)
        {
            if (hdlr == null)                                   { return; }

            Guid[] eventCategoryIds = hdlr.EventCategoryIdsHandled();
            if (eventCategoryIds == null)                       { return; }


            for (int idIndex = 0; idIndex < eventCategoryIds.Length; idIndex++)
            {
                if (!m_eventCategoryIdsToHandlers.Contains(eventCategoryIds[idIndex].ToString().ToUpper()))
                {
                    m_eventCategoryIdsToHandlers.Add(eventCategoryIds[idIndex].ToString().ToUpper(), hdlr);
                }
            }
        }
	}
}
