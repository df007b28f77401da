using System;
using System.IO;
using System.Web.Services;
using System.Web;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;
using Connectivity.Core.Exceptions;
using Connectivity.Core.DataAccess;
using Connectivity.Core.Security;
using Connectivity.Core.Database;
using static Connectivity.Core.Objects.Permission;

namespace Connectivity.Core.Services
{
	/// <summary>
	/// services
	/// </summary>
	[Service]
	public class SiteServices : ContextBoundObject
	{
		/// <summary>
		/// returns a stream that corresponds to the resource given
		/// for a web service stream return, you have to return without closing the stream
		/// </summary>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, SystemPermission.ReplicateSite)]
		public Stream DownloadResource(Resource currRes, long firstByte,
										long lastByte)
		{
			IResourceCtx currentSite = SystemPrincipal.CurrentPrincipal.KnowledgeVault;
			if (currentSite == null)
			{
				throw new CoreException(CoreErrCodes.TransactionInvalidPrincipal);
			}

			// This holds the last valid byte index. For example, a 100-byte resource gives 99, so
			// requests are clamped to 0..99.
			long lRSize = ResourceStore.GetResourceSize(currentSite, currRes) - 1;

			// error checking
			if (lastByte < firstByte)
			{
				throw new CoreException(CoreErrCodes.ResourcePartInvalidByteRange);
			}
			if (lastByte > lRSize)
			{
				lastByte = lRSize;
			}

			// get the stream
			Stream stream = null;
			// The stream is closed on every path except when it is returned whole, since the web
			// service has to send it open.
			bool bCloseStream = true;
			try
			{
				stream = ResourceStore.GetResourceStream(currentSite, currRes);
				// The stream's actual length can differ from the stored size, so the range is
				// clamped again against the stream.
				if (lastByte > stream.Length - 1)
				{
					lastByte = stream.Length - 1;
				}

				// first check if they want only the entire stream
				if (firstByte == 0 && lastByte == stream.Length - 1)
				{
					// the web service must not get a closed stream
					bCloseStream = false;
					return stream;
				}
				else
				{
					// just see if we get some of it
					return ResourceParts.GetPartFromStream(stream, firstByte, lastByte);
				}
			}
			finally
			{
				if (bCloseStream && stream != null)
				{
					// close it
					stream.Close();
				}
			}
		}

		/// <summary>
		/// signs into this site using the remote site as the identity
		/// this operation is anonymous to validate the remote site's signature
		/// </summary>
		/// <param name="fromsite">
		/// Remote site identity.
		/// </param>
		[ServiceAPI(TransactionReqs.RequiresNone, DatabaseReqs.RequiresNone, PrincipalReqs.AllowsAnonymous)]
		public Token SignInSite(string fromsite, byte[] data, byte[] signature, Guid vaultguid)
		{
			// Check KM compatibility - is a protection against UR reconnects
			if (SiteCompatibility.GetSiteCompatibilityWithKnowledgeMaster().Status != 0)
				throw new EncodableException (SecurityErrCodes.IncompatibleKnowledgeMaster);

			KnowledgeVault vault;
			User user;
			System.Collections.ArrayList permissions;
			Token token;

			Transaction trans = new Transaction(TransactionReqs.RequiresNone, 
				DatabaseReqs.RequiresSystem, DatabaseUser.System);
			using (trans)
			{
				// first thing to do is authenticate
				if (AuthenticateSignature(fromsite, data, signature) == false)
				{
					// they don't check out
					throw new EncodableException(SecurityErrCodes.UserIsDisabled);
				}

				vault = KnowledgeVaults.GetKnowledgeVaultByGuid(vaultguid);
				if (vault == null)
					throw new EncodableException(CoreErrCodes.KnowledgeVaultDoesNotExist);
				// A signed-in site gets the system user with Administrator permissions on the
				// requested vault.
				user = Users.GetUser("Autodesk System");

				// create the token
				// get the admin role
				permissions = Roles.GetPermissions(Roles.GetRoleBySystemName("Administrator"));
					
				token = new Token(user, vault, permissions);
			}

			return token;
		}

		/// <summary>
		/// private helper to verify the passed signature
		/// </summary>
		/// <param name="fromsite">
		/// Remote site identity.
		/// </param>
		private bool AuthenticateSignature(string fromsite, byte[] data, byte[] signature)
		{
			// get the public key from the site
			Site site = Sites.GetSite(fromsite);
			if (site != null)
			{
				// The remote site's public key is stored as XML on its site record; an unknown
				// site name fails verification.
				CryptoExchange cryptoexchange = CryptoExchange.DeserializeFromXML(site.PublicKey);
				return cryptoexchange.Verify(data, signature);
			}
			return false;
		}
	}
}
