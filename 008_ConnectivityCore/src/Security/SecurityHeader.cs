/*
 * SOAP header carrying an encrypted session ticket and the caller's user id; SecurityExtension
 * builds it in CreateSecurityHeader and reads Ticket back through Token.Decrypt.
 */
using System.Security.Permissions;
using System.Web.Services.Protocols;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;

namespace Connectivity.Core.Security
{
  /// <summary>
  /// Summary description for SecurityHeader.
  /// </summary>
  public class SecurityHeader : SoapHeader
  {
    private string m_ticket;
    private long m_userId;

    /// <summary>
    /// A header built without arguments starts with an empty ticket and user id 0 until its
    /// properties are set.
    /// </summary>
    public SecurityHeader()
    {
      m_ticket = "";
      m_userId = 0;
    }

    /// <param name="ticket"></param>
    /// <param name="userId"></param>
    public SecurityHeader( string ticket, long userId )
    {
      m_ticket = ticket;
      m_userId = userId;
    }

    public string Ticket
    { 
      get { return m_ticket; }
      set { m_ticket = value; }
    }

    public long UserId
    { 
      get { return m_userId; }
      set { m_userId = value; }
    }
  }
}
