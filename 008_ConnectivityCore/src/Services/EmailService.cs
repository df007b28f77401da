using System;

using Connectivity.Core.Util;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.DataAccess;

namespace Connectivity.Core.Services
{
    /// <summary>
    /// The EmailService class allows mailing
    /// notifications to certain users.
    /// </summary>
    [Service]
    public class EmailService
    {
        /// <summary>
        /// Instantiate an IEmailHandler.
        /// </summary>
        /// <param name="handlerType">The handler string, which
        /// includes both the type and the assembly handling
        /// email.</param>
        /// <returns></returns>
        private IEmailHandler GetEmailHandler(string handlerType)
        {
            IEmailHandler emailHandler = null;

            try
            {
                emailHandler = Activator.CreateInstance(Type.GetType(handlerType, true)) as IEmailHandler;
            }
            catch (Exception e)
            {
                throw new EncodableException(EmailErrCodes.FailureToLoadEmailHandler, e);
            }

            try
            {
                emailHandler.Inititalize();
            }
            catch (Exception e)
            {
                throw new EncodableException(EmailErrCodes.ErrorInitializeEmailhandler, e);
            }

            return emailHandler;
        }

        /// <summary>
        /// Sends email.
        /// </summary>
        /// <param name="from">The sender.</param>
        /// <param name="sendTo">The recipient.</param>
        /// <param name="subject">The subject.</param>
        /// <param name="body">The body.</param>
        /// <param name="mailformat">The format of the e-mail message (HTML or Text)</param>
        /// <param name="attachments">The list of attachments for an e-mail message.</param>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public void Send(string from, string sendTo, string subject, string body, long mailformat, EmailAttachment[] attachments)
        {
            if (from == null || sendTo == null)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            Connectivity.Core.Util.EmailSection configuration = Connectivity.Core.Util.EmailSection.Instance();
            if (configuration.enabled == false)
            {
                EmailExceptionLogger logger = new EmailExceptionLogger();

                // Create an exception that will be used to log the error details.
                Exception e = new Exception("The Email service is configured to a disabled state.");
                EncodableException enc = new EncodableException(EmailErrCodes.EmailIsConfiguredAsDisabled, e);
                logger.WriteLine(enc.ToString());
                logger.Flush();

                // Then raise the main exception so the user knows the error
                // occurred.
                throw e;
            }

            try
            {
                IEmailHandler emailHandler = GetEmailHandler(configuration.handler);

                bool html = mailformat > 0;
                emailHandler.Send(from, sendTo, subject, body, html, attachments);
            }
            catch (Exception e)
            {
                EmailExceptionLogger logger = new EmailExceptionLogger();
                EncodableException enc = new EncodableException(EmailErrCodes.ErrorSendingEmail, e);
                logger.WriteLine(enc.ToString());
                logger.Flush();
                throw;
            }

            if (EmailExceptionLogger.Loglevel > 0)
            {
                EmailExceptionLogger logger = new EmailExceptionLogger();
                logger.WriteLine("Email sent successfully. To: " + sendTo + " From: " + from);
                logger.Flush();
            }
        }

        /// <summary>
        /// Sends email without specifying the sender. Sender specified
        /// in connectivity-web.config.
        /// </summary>
        /// <param name="sendTo">The recipient.</param>
        /// <param name="subject">The subject.</param>
        /// <param name="body">The body.</param>
        /// <param name="mailformat">The format of the e-mail message (HTML or Text)</param>
        /// <param name="attachments">The list of attachments for an e-mail message.</param>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public void Send(string sendTo, string subject, string body, long mailformat, EmailAttachment[] attachments)
        {
            Send(String.Empty, sendTo, subject, body, mailformat, attachments);
        }

        /// <summary>
        /// Sends email specifying the sender and the SMTP server.
        /// </summary>
        /// <param name="from">The sender.</param>
        /// <param name="sendTo">The recipient.</param>
        /// <param name="subject">The subject.</param>
        /// <param name="body">The body.</param>
        /// <param name="mailformat">The format of the e-mail message (HTML or Text)</param>
        /// <param name="attachments">The list of attachments for an e-mail message.</param>
        /// <param name="smtpServer">The SMTP server name.</param>
        /// <param name="smtpPort">The SMTP server port number.</param>
        /// <param name="smtpAuthenticate">True if SMTP server authenticates before sending email, otherwise false.</param>
        /// <param name="username">Username used to authenticate to the SMTP server.</param>
        /// <param name="password">Password used to authenticate to the SMTP server.</param>
        [ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresSystem, PrincipalReqs.AllowsAnonymous)]
        public void Send(string from, string sendTo, string subject, string body, long mailformat, EmailAttachment[] attachments, string smtpServer, int smtpPort, bool smtpAuthenticate, string username, string password)
        {
            if (from == null || from.Trim() == String.Empty || 
                sendTo == null || sendTo.Trim() == String.Empty ||
                smtpServer == null || smtpServer.Trim() == String.Empty)
            {
                throw new CoreException(CoreErrCodes.IllegalNullParam);
            }

            Connectivity.Core.Util.EmailSection configuration = Connectivity.Core.Util.EmailSection.Instance();
            IEmailHandler emailHandler = GetEmailHandler(configuration.handler);

            bool html = mailformat > 0;
            emailHandler.Send(from, sendTo, subject, body, html, attachments, smtpServer, smtpPort, smtpAuthenticate, username, password);
        }
    }
}
