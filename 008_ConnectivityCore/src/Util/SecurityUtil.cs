using System;
using System.IO;
using System.Security.AccessControl;
using System.Security.Principal;

namespace Connectivity.Core.Util
{
	/// <summary>
	/// File-system permission helpers for the file stores and temporary folders. Where the file
	/// system keeps no Windows access lists, setting them is skipped and only the folders are made.
	/// </summary>
	public static class SecurityUtil
	{
		[Flags]
		public enum EnsureOptions
		{
			EnsureFolderExists = 1,
			EnsurePermissionsSet = 2
		}

		/// <summary>
		/// Makes the file store folder (EnsureFolderExists) and gives the current user full control
		/// of it (EnsurePermissionsSet).
		/// </summary>
		public static void EnsureFilestorePermissions(string path, EnsureOptions options)
		{
			if ((options & EnsureOptions.EnsureFolderExists) != 0 && !Directory.Exists(path))
			{
				Directory.CreateDirectory(path);
			}
			if ((options & EnsureOptions.EnsurePermissionsSet) != 0 && Directory.Exists(path))
			{
				GrantPathPermission(path, CurrentAccount(), FileSystemRights.FullControl);
			}
		}

		/// <summary>
		/// Adds an allow rule for the account to the folder's access list (inherited by its
		/// children).
		/// </summary>
		public static void GrantPathPermission(string path, NTAccount account, FileSystemRights rights)
		{
			ChangePathPermission(path, account, rights, true);
		}

		/// <summary>
		/// Creates a new folder of that name under the temporary folder.
		/// </summary>
		public static DirectoryInfo CreateTempfolder(string name)
		{
			return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), name));
		}

		private static NTAccount CurrentAccount()
		{
			return new NTAccount(Environment.UserDomainName, Environment.UserName);
		}

		private static bool ChangePathPermission(string path, IdentityReference account, FileSystemRights rights, bool add)
		{
			try
			{
				DirectoryInfo dir = new DirectoryInfo(path);
				DirectorySecurity security = dir.GetAccessControl();
				FileSystemAccessRule rule = new FileSystemAccessRule(account, rights,
					InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit,
					PropagationFlags.None, AccessControlType.Allow);
				if (add)
					security.AddAccessRule(rule);
				else
					security.RemoveAccessRule(rule);
				dir.SetAccessControl(security);
				return true;
			}
			catch (PlatformNotSupportedException)
			{
			}
			catch (NotSupportedException)
			{
			}
			catch (NotImplementedException)
			{
			}
			catch (IdentityNotMappedException)
			{
			}
			return false;
		}

		/// <summary>
		/// Gives an account rights on a path for as long as the object lives; Dispose takes them
		/// back.
		/// </summary>
		public sealed class TransientPathPermission : IDisposable
		{
			private string m_path;
			private IdentityReference m_account;
			private FileSystemRights m_rights;
			private bool m_granted;

			private TransientPathPermission(string path, IdentityReference account, FileSystemRights rights)
			{
				m_path = path;
				m_account = account;
				m_rights = rights;
				m_granted = Directory.Exists(path) && ChangePathPermission(path, account, rights, true);
			}

			public static TransientPathPermission AllowAllUsers(string path, FileSystemRights rights)
			{
				return new TransientPathPermission(path, new SecurityIdentifier(WellKnownSidType.WorldSid, null), rights);
			}

			public static TransientPathPermission AllowCurrentUser(string path, FileSystemRights rights)
			{
				return new TransientPathPermission(path, CurrentAccount(), rights);
			}

			public void Dispose()
			{
				if (m_granted)
				{
					ChangePathPermission(m_path, m_account, m_rights, false);
					m_granted = false;
				}
			}
		}
	}
}
