using System;
using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Services;
using System.Security;
using System.Security.Principal;
using System.Threading;

namespace Connectivity.Core.Security
{
	public class SystemIdentity: IIdentity
	{
		/// User object pointed to by this Identity object
		private User m_user;
		/// Timestamp indicating when last login occurred
		private DateTime m_loginTimestamp;
		/// Permissions array belonging to the User
		private long[] m_permissions;
		/// Class constructor
		/// Authorization token
		public SystemIdentity(Token currentToken)
		{
			m_user = currentToken.User;
			m_loginTimestamp = currentToken.Timestamp;
			m_permissions = currentToken.Permissions;
		}

		/// Accessor for User
		public User User
		{
			get {return m_user;}
		}

		/// Accessor for last login Timestamp
		public DateTime LoginTimestamp
		{
			get {return m_loginTimestamp;}
		}

		/// Accessor for permissions
		internal long[] Permissions
		{
			get {return m_permissions;}
		}

		/// Determines whether a permission is present
		/// Permission
		/// true/false based on permission
		public bool HasPermission(long permission)
		{
			for ( int ix = 0; ix < m_permissions.Length; ix++ )
			{
				if ( m_permissions[ix] == permission )
					return true;
			}

			return false;
		}

		#region IIdentity Members

		string IIdentity.AuthenticationType
		{
			get { return "IdentityAuthenticationType"; }
		}

		bool IIdentity.IsAuthenticated
		{
			get { return true; }
		}

		string IIdentity.Name
		{
			get { return this.m_user.Name; }
		}

		#endregion

		/// Static properties to obtain current identity
		public static SystemIdentity CurrentIdentity
		{
			get { return Thread.CurrentPrincipal.Identity as SystemIdentity; }
		}
	}
}
