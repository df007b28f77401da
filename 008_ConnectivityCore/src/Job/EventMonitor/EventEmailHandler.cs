/*
 * Builds plain-text email bodies that describe signaled vault events. Subclasses declare which
 * event categories they handle and produce the body for each event. The constructor reads the SSL
 * flag and port from the web server configuration and loads localized field labels from the
 * embedded resource set. Subclasses can replace any label through the protected title properties.
 * BaseUri combines the configuration values with the local host name. EmailBodyForEvent_Standard
 * writes one labelled line per field, and ConvertPropertiesToString can supply a tail of property
 * lines to append.
 */
using System;
using System.Resources;
using System.Reflection;
using System.Text;
using Connectivity.Core.Database;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using Connectivity.Core.Util;
using System.Net;

namespace Connectivity.Core.Job.EventMonitor
{
  public abstract class EventEmailHandler
  {
    private bool m_SSL = false;
    /// <summary>
    /// Port is 80 only until the constructor replaces it with the configured port.
    /// </summary>
    private int m_Port = 80;

    private ResourceManager m_resourceMgr = new ResourceManager("Connectivity.Core.Job.EventMonitor.Resource", Assembly.GetExecutingAssembly());
    string m_Email_Event = string.Empty, m_Email_Entity = string.Empty;
    string m_Email_URL = string.Empty, m_Email_Vault = string.Empty;
    string m_Email_User = string.Empty, m_Email_Time = string.Empty;

    #region Abstract Methods

    public abstract Guid[] EventCategoryIdsHandled();

    public abstract string EmailBodyForEvent(EventSubscription eventSubsc, SignaledEvent sigEvent);

    #endregion

    #region Protected

    protected bool SSL { get { return m_SSL; } }
    protected int Port { get { return m_Port; } }
    protected string EventTitle { get { return m_Email_Event; } set { m_Email_Event = value; } }
    protected string EntityTitle { get { return m_Email_Entity; } set { m_Email_Entity = value; } }
    protected string URLTitle { get { return m_Email_URL; } set { m_Email_URL = value; } }
    protected string VaultTitle { get { return m_Email_Vault; } set { m_Email_Vault = value; } }
    protected string UserTitle { get { return m_Email_User; } set { m_Email_User = value; } }
    protected string TimeTitle { get { return m_Email_Time; } set { m_Email_Time = value; } }

    public EventEmailHandler()
    {
      WebserverSection config = WebserverSection.Instance();
      m_SSL = config.sslRequired;
      m_Port = config.port;

      // GetString returns null for a missing key, and a null label concatenates as empty text in
      // the body.
      m_Email_Event = m_resourceMgr.GetString("Email_Event");
      m_Email_Entity = m_resourceMgr.GetString("Email_Entity");
      m_Email_URL = m_resourceMgr.GetString("Email_URL");
      m_Email_Vault = m_resourceMgr.GetString("Email_Vault");
      m_Email_User = m_resourceMgr.GetString("Email_User");
      m_Email_Time = m_resourceMgr.GetString("Email_Time");
    }

    protected Uri BaseUri
    {
      get
      {
        // With SSL off and port 8080, the result is http, then this machine's host name, port 8080
        // and the fixed services path.
        UriBuilder builder = new UriBuilder(m_SSL ? "https" : "http",
                                            Dns.GetHostName(),
                                            m_Port,
                                            @"/AutodeskDM/Services/");
        return (builder.Uri);
      }
    }

    protected string EmailBodyForEvent_Standard(EventSubscription eventSubsc, SignaledEvent sigEvent, string eventName, Uri uriToEntity, string appendToEnd)
    {
      // A missing subscription or event yields an empty body rather than an exception.
      if (eventSubsc == null || sigEvent == null)
        return ("");

      StringBuilder sb = new StringBuilder();
      
      sb.Append(m_Email_Event + ": " + eventName);
      sb.Append("\n");

      // EntityName must be non-null here; when it is empty, the entity line is left out entirely.
      if (sigEvent.EntityName.Length > 0)
      {
        sb.Append(m_Email_Entity + ": " + sigEvent.EntityName);
        sb.Append("\n");
      }

      if (uriToEntity != null)
      {
        string debugUri = string.Empty;
        // A user-escaped URI's AbsoluteUri is used as is; otherwise a new Uri is parsed from the
        // string form first.
        if (uriToEntity.UserEscaped)
          debugUri = uriToEntity.AbsoluteUri;
        else
          debugUri = new Uri(uriToEntity.ToString()).AbsoluteUri;

        sb.Append(debugUri);
        sb.Append("\n");
      }

      sb.Append(m_Email_Vault + ": " + sigEvent.KnowledgeVaultName);
      sb.Append("\n");

      sb.Append(m_Email_User + ": " + Utilities.FormattedUserName(sigEvent.UserFirstName, sigEvent.UserLastName));
      sb.Append("\n");

      // The time line has no trailing newline, so appended text must begin with its own newline,
      // as ConvertPropertiesToString output does.
      sb.Append(m_Email_Time + ": " + sigEvent.SignaledDateTime.ToString());

      sb.Append(appendToEnd);

      return (sb.ToString());
    }

    /// <summary>
    /// Writes one "Name: Val" line per property, each preceded by a newline, and returns an empty
    /// string when Properties is null or empty. Every entry is cast to NameValuePair, so any other
    /// element type throws.
    /// </summary>
    protected string ConvertPropertiesToString(SignaledEvent sigEvent)
    {
      StringBuilder sb = new StringBuilder();

      if (null != sigEvent.Properties)
      {
        for (int i = 0; i < sigEvent.Properties.Count; ++i)
        {
          NameValuePair nvPair = (NameValuePair)(sigEvent.Properties[i]);

          sb.Append("\n");
          sb.Append(nvPair.Name + ": " + nvPair.Val);
        }
      }

      return (sb.ToString());
    }
    #endregion
  }
}
