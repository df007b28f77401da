using System;
using System.Security.Cryptography;
using System.Text;

namespace Connectivity.Common
{
	/// <summary>
	/// Protects stored secrets (the remembered password) for the current user.
	/// </summary>
	public class Security
	{
		/// <summary>
		/// Protects text for the current user; the result is Base64.
		/// </summary>
		public static string Encrypt(string text)
		{
			if (text == null || text.Length == 0)
				return String.Empty;
			byte[] data = ProtectedData.Protect(Encoding.UTF8.GetBytes(text), null, DataProtectionScope.CurrentUser);
			return Convert.ToBase64String(data);
		}

		/// <summary>
		/// Reverses Encrypt. Text that was not protected for this user gives an empty string.
		/// </summary>
		public static string Decrypt(string text)
		{
			if (text == null || text.Length == 0)
				return String.Empty;
			try
			{
				byte[] data = ProtectedData.Unprotect(Convert.FromBase64String(text), null, DataProtectionScope.CurrentUser);
				return Encoding.UTF8.GetString(data);
			}
			catch (FormatException)
			{
				return String.Empty;
			}
			catch (CryptographicException)
			{
				return String.Empty;
			}
		}
	}
}
