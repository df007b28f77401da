using System;

using Connectivity.Core.Objects;

namespace Connectivity.Core.Security
{
	/// <summary>
	/// This is an internal class which contains an instance of Token. It is used to get around a problem with 
	/// FormsAuthentication.Encrypt, which makes the assumption that it will not serialize an array. It handles this 
	/// with StringBuilder, and thus does not work.
	/// 
	/// Since FormsAuthentication.Encrypt cannot handle an array of type Byte, it is necessary to use this implementation.
	/// </summary>
	[Serializable]
	public class AuthenticationContext
	{
		public User m_user;
		public KnowledgeVault m_knowledgeVault;
		public DateTime m_timeStamp;
		public long[] m_permissions;
		public AuthenticationContext(User user, KnowledgeVault vault, long[] permissions, DateTime timeStamp)
		{
			m_user = user;
			m_knowledgeVault = vault;
			m_timeStamp = timeStamp;
			m_permissions = permissions;
		}
	}
}
