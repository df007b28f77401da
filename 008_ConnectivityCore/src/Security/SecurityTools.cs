/*
 * Creates random Base64 salts and SHA-1 hashes of a password with a salt appended.
 */
using System;
using System.Security.Cryptography;
using System.Text;

namespace Connectivity.Core.Security
{
	/// <summary>
	/// Helpers to create salts and salted password hashes.
	/// </summary>
	internal class SecurityTools
	{
		private const int SYSTEM_SALT_SIZE = 5;

		private SecurityTools()
		{
		}

		/// <summary>
		/// Five random bytes encode to eight Base64 characters, the last being one '=' pad.
		/// </summary>
		internal static string CreateSalt() 
		{
			RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider();
			byte[] salt = new byte[SYSTEM_SALT_SIZE];
			rng.GetBytes(salt);
			return Convert.ToBase64String(salt);
		}

		/// <summary>
		/// The password comes before the salt, so the same pair must be given in the same order to
		/// reproduce the hash.
		/// </summary>
		internal static string CreatePasswordHash(string pwd, string salt)
		{
			string saltAndPassword = pwd + salt;
			byte[] saltAndPassword2 = Encoding.UTF8.GetBytes(saltAndPassword);
			SHA1 sha1 = SHA1.Create();
			string passwordHash = Convert.ToBase64String(sha1.ComputeHash(saltAndPassword2));
			return passwordHash;
		}

	}
}
