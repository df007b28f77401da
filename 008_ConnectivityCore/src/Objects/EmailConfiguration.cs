/*
 * Carries the settings for sending mail over SMTP: the sender, server name and port, optional
 * authentication credentials, SSL and an on/off switch. The port is one integer with two views,
 * raw through SmtpServerPort and as text through SmtpPortnumber, where zero or a negative value
 * reads back as an empty string.
 */
using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// Email configuration settings.
	/// </summary>
	/// <Comments>
	/// See MSDN documentation for smtp mail client classes.
	/// </Comments>
    public class EmailConfiguration
    {
        String m_emailFrom;

        String m_smtpServerName;
        Int32 m_smtpServerPort;

        String m_smtpUsername;
        String m_smtpPassword;

        Boolean m_enableEmail;
        Boolean m_enableSmtpAuthentication;
        Boolean m_enableSSL;

        public Boolean EnableEmailNotification
        {
            get { return m_enableEmail; }
            set { m_enableEmail = value; }
        }

        public String SmtpServerName
        {
            get { return m_smtpServerName; }
            set { m_smtpServerName = value; }
        }

        public String EmailFrom
        {
            get { return m_emailFrom; }
            set { m_emailFrom = value; }
        }

        public String SmtpPortnumber
        {
            get
            {
                // Zero and negatives both read back as empty text, so a port of 0 set through
                // SmtpServerPort shows as "".
                if (m_smtpServerPort <= 0)
                {
                    return String.Empty;
                }
                return m_smtpServerPort.ToString();
            }
            set
            {
                // Empty text stores -1, which the getter turns back into ""; any other text goes
                // through Int32.Parse and throws if it is not a number, so "587" stores 587.
                if (value.Length > 0)
                {
                    m_smtpServerPort = Int32.Parse(value);
                }
                else
                {
                    m_smtpServerPort = -1;
                }
            }
        }

        public Int32 SmtpServerPort
        {
            get { return m_smtpServerPort; }
            set { m_smtpServerPort = value; }
        }

        public Boolean EnableSSL
        {
            get { return m_enableSSL; }
            set { m_enableSSL = value; }
        }

        public Boolean EnableSmtpAuthentication
        {
            get { return m_enableSmtpAuthentication; }
            set { m_enableSmtpAuthentication = value; }
        }

        public String SmtpUsername
        {
            get { return m_smtpUsername; }
            set { m_smtpUsername = value; }
        }

        public String SmtpPassword
        {
            get { return m_smtpPassword; }
            set { m_smtpPassword = value; }
        }
    }
}
