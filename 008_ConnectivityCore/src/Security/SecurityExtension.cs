/*
 * SOAP extension that authenticates each incoming call. After the request is deserialized, it
 * finds the SecurityHeader and KnowledgeLibraryHeader among the message headers, decrypts the
 * ticket into a Token and assigns the caller's principal through SystemPrincipal. A call without a
 * SecurityHeader still gets a principal built from the library name alone. Any failure along this
 * path becomes a SOAP exception with the BadAuthenticationToken code. CreateSecurityHeader
 * performs the reverse step, building the header a client sends from a Token.
 */
using System;
using System.Web;
using System.Web.Services.Protocols;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Security;

using Connectivity.Core.Objects;

namespace Connectivity.Core.Security
{
  /// <summary>
  /// Summary description for SecurityExtension.
  /// </summary>
  public class SecurityExtension : SoapExtension
  {
    #region Methods

    #region Class Utilities

    /// <param name="initializer"></param>
    public override void Initialize(object initializer)
    {
      return;
    }

    /// <param name="t"></param>
    public override object GetInitializer(Type t)
    {
      return null;
    }

    /// <param name="i"></param>
    /// <param name="a"></param> 
    public override object GetInitializer(LogicalMethodInfo i, SoapExtensionAttribute a)
    {
      return null;
    }

    #endregion //// Class Utilities ///
    #region Class Policies

    /// <param name="message"></param>
    public override void ProcessMessage(SoapMessage message)
    {
      // Only AfterDeserialize does work, because the request's headers are filled in only once the
      // message has been deserialized. The other stages pass through.
      switch (message.Stage)
      {
        case SoapMessageStage.AfterDeserialize:
          AuthenticateCaller(message);
          break;
        case SoapMessageStage.BeforeSerialize:
          break;
        case SoapMessageStage.AfterSerialize:
          break;
        case SoapMessageStage.BeforeDeserialize:
          break;
      }
    }

    /// <summary>
    /// Returns the first SecurityHeader found, or null when none was sent; the library header
    /// lookup below works the same way.
    /// </summary>
    private SecurityHeader GetSecurityHeader(SoapMessage message)
    {
      foreach (SoapHeader o in message.Headers)
      {
        if (o is SecurityHeader)
        {
          return (SecurityHeader)o;
        }
      }
      return null;
    }

    private KnowledgeLibraryHeader GetKnowledgeLibraryHeader(SoapMessage message)
    {
      foreach (SoapHeader o in message.Headers)
      {
        if ( o is KnowledgeLibraryHeader )
        {
          return ( KnowledgeLibraryHeader ) o;
        }
      }
      return null;
    }

    private void AuthenticateCaller(SoapMessage message)
    {
      string libraryName = null;
 
			try
      {
        HttpContext context = HttpContext.Current;

        SecurityHeader secHeader = GetSecurityHeader(message);
        KnowledgeLibraryHeader klHeader = GetKnowledgeLibraryHeader(message);

        if (klHeader != null)
        {
          libraryName = klHeader.KnowledgeLibrary;
        }

        //secheader can be null for circumstance when in configuration mode client needs limited privileges
        if (secHeader != null )
        {
          // The one-argument Decrypt uses the Session type. A ticket is therefore read only if it
          // was signed and encrypted with this process's session keys; otherwise it throws and
          // lands in the catch below.
          Token token = Token.Decrypt(secHeader.Ticket);

          SystemPrincipal.Assign( token, libraryName );
        }
        else
        {
          SystemPrincipal.Assign( libraryName );
        }
      }
      catch (Exception e)
      {
        ExceptionEncoder error = new ExceptionEncoder(new EncodableException(SecurityErrCodes.BadAuthenticationToken, e));
        throw error.ToSoapException(System.Web.HttpContext.Current);
      }
    }

    public static SecurityHeader CreateSecurityHeader( Token token )
    {
      // UserId is taken from the token's user and travels unencrypted next to the encrypted
      // ticket.
      return new SecurityHeader()
      {
        Ticket = Token.Encrypt( token ),
        UserId = token.User.Id
      };
    }

    #endregion //// Class Policies ///

    #endregion ////////////////////////
  }
}
