using System;
using System.Web;
using System.Net.Mail;
using System.Net;

using Exceptions = Connectivity.Core.Exceptions;

namespace Connectivity.Core.Util
{
    /// <summary>
    /// Works for sending emails through an smtp host.  Allows attachments of streams, 
    /// which MUST have to have the name of the file and then mimetype given with them.
    /// </summary>
    public class EmailHandler : IEmailHandler
    {

        public EmailHandler()
        {
        }

        /// <summary>
        /// This method is used as an entry point for the ComponentLoader,
        /// and is here becuase of the interface defn.  Leave it unimplemented.
        /// </summary>
        public void Inititalize()
        {
        }

        /// <summary>
        /// This method will send an email based on the configuration file settings.  
        /// If from is null, then the configuration file settings are used for the 'from' address
        /// </summary>
        /// <param name="from">The address the email is coming from - Is null, config is used</param>
        /// <param name="sendTo">The address the email is going to</param>
        /// <param name="subject">The subject of the email</param>
        /// <param name="body">The message body of the email</param>
        /// <param name="mailFormat">Specifies whether the email should be sent as text or html</param>
        /// <param name="attachments">Array of attachments to go on the email -  Note that the streams 
        /// MUST have the Filename and the MediaType given with them</param>
        public void Send(string from, string sendTo, string subject, string body, bool mailFormat, EmailAttachment[] attachments)
        {
            EmailSection section = EmailSection.Instance();

            // Both null and empty from values fall back to the configured sender address.
            from = from == null || from == String.Empty ? section.fromAddress : from;

            // Server, port and credentials always come from the email configuration section in
            // this overload.
            Send(from, sendTo, subject, body, mailFormat, attachments, section.smtpserver.name, section.smtpserver.port, section.smtpserver.authenticate.enabled, section.smtpserver.authenticate.username, section.smtpserver.authenticate.password);
        }

        /// <summary>
        /// This method will send an email based on the arguments given.
        /// </summary>
        /// <param name="from">The address the email is coming from</param>
        /// <param name="sendTo">The address the email is going to</param>
        /// <param name="subject">The subject of the email</param>
        /// <param name="body">The message body of the email</param>
        /// <param name="mailformat">Specifies whether the email should be sent as text or html</param>
        /// <param name="attachments">Array of attachments to go on the email -  Note that the streams 
        /// MUST have the Filename and the MediaType given with them</param>
        /// <param name="smtpServer">smtp server to send the message out through</param>
        /// <param name="smtpServerPort">smtp port on the smtpServer to send the message</param>
        /// <param name="smtpAuthenticate">Specifies whether the smtpserver needs authentication</param>
        /// <param name="user">user if authentication is needed</param>
        /// <param name="pass">pass if authentication is needed</param>
        public void Send(string from, string sendTo, string subject, string body, bool mailformat, EmailAttachment[] attachments, string smtpServer, int smtpServerPort, bool smtpAuthenticate, string user, string pass)
        {
            MailMessage mailMessage = new MailMessage(from, sendTo);
            mailMessage.Subject = subject;
            mailMessage.Body = body;
            mailMessage.IsBodyHtml = mailformat;

            // A null or empty attachments array sends the message without attachments.
            if (attachments != null && attachments.Length > 0)
            {
                for (int i = 0; i < attachments.Length; i++)
                {
                    // Ensure the attachments are setup correctly
                    System.IO.Stream attachmentStream = attachments[i].Stream;
                    // The whole send fails on the first attachment with no stream or no file name;
                    // nothing is sent in that case.
                    if (attachmentStream == null)
                    {
                        throw new Exceptions.EncodableException(Exceptions.EmailErrCodes.InvalidAttachmentStream);
                    }

                    string attachmentName = attachments[i].Filename;
                    if (attachmentName == null || attachmentName.Length < 1)
                    {
                        throw new Exceptions.EncodableException(Exceptions.EmailErrCodes.InvalidAttachmentName);
                    }
                    // Only the file-name part of the path is kept, so the recipient sees no local
                    // directory.
                    attachmentName = System.IO.Path.GetFileName(attachmentName);

                    mailMessage.Attachments.Add(
                        new Attachment(attachments[i].Stream, attachmentName,
                        attachments[i].MediaType));
                }
            }
          
            SmtpClient mailSender = new SmtpClient(smtpServer);

            if (smtpAuthenticate)
            {
                // When authentication is on, the given user name and password are used as they are.
                mailSender.Credentials = new NetworkCredential(user, pass);
            }

            // Any port of -1 or lower keeps the SmtpClient default port.
            if (smtpServerPort > -1)
            {
                mailSender.Port = smtpServerPort;
            }
            mailSender.Send(mailMessage);
        }
    }
}
