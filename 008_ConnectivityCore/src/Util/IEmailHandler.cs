/*
 * Email sending contract with Inititalize and two Send overloads; the longer overload adds the
 * SMTP server, port, authentication flag and credentials.
 */
namespace Connectivity.Core.Util
{
    public interface IEmailHandler
    {
        void Inititalize();
        void Send(string from, string sendTo, string subject, string body, bool mailformat, EmailAttachment[] attachments);
        void Send(string from, string sendTo, string subject, string body, bool mailformat, EmailAttachment[] attachments, string smtpServer, int smtpServerPort, bool smtpAuthenticate, string username, string password);
    }
}
