/*
 * Holds an authenticated user, an optional knowledge vault, permission ids and a timestamp, and
 * converts them to and from a Base64 string. Encrypt copies these four values into a serializable
 * AuthenticationContext, serializes it to binary and DES-encrypts it; session tokens also get an
 * HMAC-SHA256 tag before Base64 encoding. Decrypt runs the same steps in reverse and builds a new
 * Token. The session keys and the MAC key are generated once per process in the static
 * constructor, so a session ticket can be read only by the process that issued it, and not after
 * that process restarts.
 */
using System;
using System.Collections;
using System.IO;
using System.Security.Cryptography;
using System.Security.Permissions;
using System.Security.Principal;
using System.Web.Services.Protocols;

using Connectivity.Core.Exceptions;
using Connectivity.Core.Objects;
using Connectivity.Core.Util;

namespace Connectivity.Core.Security
{
  /// <summary>
  /// This class is used to manage permissions in Knowledge Server.
  /// </summary>
  public class Token
  {
    #region Class Utilities

    static Token()
    {
      // Fixed key and IV used for every token type other than Session; they are the same on every
      // run.
      keyStatic = new byte[] { 0x11, 0x22, 0x33, 0x44, 0x55, 0x66, 0x77, 0x88 };
      IVStatic = new byte[] { 0x88, 0x77, 0x66, 0x55, 0x44, 0x33, 0x22, 0x11 };
      // A new DES provider generates a random key and IV, which serve as the session key and IV
      // for the life of the process.
      DESCryptoServiceProvider s = new DESCryptoServiceProvider();
      keySession = s.Key;
      IVSession = s.IV;
      // Thirty-two random bytes form the HMAC-SHA256 key that signs session tickets.
      macKeySession = new byte[32];
      using (RandomNumberGenerator rng = RandomNumberGenerator.Create())
      {
        rng.GetBytes(macKeySession);
      }
    }

    /// <summary>
    /// Default constructor
    /// </summary>
    /// <param name="user">User to include in the token</param>
    /// <param name="permissions">List of permissions this user has</param>
    internal Token(User user, ArrayList permissions)
      : this(user, null, permissions, DateTime.Now) { }

    internal Token(User user, long[] permissions)
      : this(user, null, permissions, DateTime.Now) { }

    internal Token(User user, KnowledgeVault knowledgeVault, ArrayList permissions)
      : this(user, knowledgeVault, permissions, DateTime.Now) { }

    internal Token(User user, KnowledgeVault knowledgeVault, long[] permissions)
      : this(user, knowledgeVault, permissions, DateTime.Now) { }

    /// <summary>
    /// The ArrayList overloads expect Permission objects and keep only their Id values.
    /// </summary>
    internal Token(User user, KnowledgeVault knowledgeVault, ArrayList permissions, DateTime dateTime)
    {
      m_user = user;
      m_knowledgeVault = knowledgeVault;
      m_timeStamp = dateTime;
      m_permissions = GetPermissions(permissions);
    }

    /// <summary>
    /// The array is stored as given, so later changes to the caller's array are seen by this token.
    /// </summary>
    internal Token(User user, KnowledgeVault knowledgeVault, long[] permissions, DateTime dateTime)
    {
      m_user = user;
      m_knowledgeVault = knowledgeVault;
      m_timeStamp = dateTime;
      m_permissions = permissions;
    }

    /// <summary>
    /// Used by DeriveToken to carry the admin credentials across; every other constructor leaves
    /// them null.
    /// </summary>
    internal Token(User user, KnowledgeVault knowledgeVault, long[] permissions, DateTime dateTime, DatabaseAuth databaseAdminAuth, WindowsIdentity windowsAdminAuth)
      : this(user, knowledgeVault, permissions, dateTime)
    {
      DatabaseAdminAuth = databaseAdminAuth;
      WindowsAdminAuth = windowsAdminAuth;
    }

    /// <summary>
    /// Replaces only the vault, keeping the user, the original timestamp, the admin credentials and
    /// the same permissions array instance.
    /// </summary>
    internal static Token DeriveToken(Token current, KnowledgeVault vault)
    {
      return new Token(current.User, vault, current.Permissions, current.Timestamp, current.DatabaseAdminAuth, current.WindowsAdminAuth);
    }

    internal User User
    {
      get { return this.m_user; }
    }

    internal KnowledgeVault KnowledgeVault
    {
      get { return this.m_knowledgeVault; }
    }

    internal DateTime Timestamp
    {
      get { return this.m_timeStamp; }
    }

    internal long[] Permissions
    {
      get { return this.m_permissions; }
    }

    #endregion ////////////////////////
    #region Class Policies

    // This is used to encrypt the data
    private static string EncryptProperties(AuthenticationContext properties, TokenType tokentype)
    {
      // Encryption comes first and the MAC is computed over the ciphertext. DecryptProperties must
      // therefore verify the tag before decrypting.
      byte[] encryptedBytes = EncryptData(ObjectUtils.SerializeObjectToBinary(properties), tokentype);
      if (tokentype == TokenType.Session)
      {
        encryptedBytes = SignData(encryptedBytes);
      }

      // convert from byte[] to string, and return
      return Convert.ToBase64String(encryptedBytes, 0, encryptedBytes.Length);
    }

    // This is used to decrypt the data
    private static AuthenticationContext DecryptProperties(string properties, TokenType tokentype)
    {
      byte[] serializedBytes = Convert.FromBase64String(properties);
      if (tokentype == TokenType.Session)
      {
        // A session ticket with a bad tag throws CryptographicException here, before any
        // decryption or deserialization takes place.
        serializedBytes = VerifyData(serializedBytes);
      }
      return (AuthenticationContext) ObjectUtils.DeserializeObjectFromBinary(DecryptData(serializedBytes, tokentype));
    }

    // Appends a keyed hash to the encrypted session data
    private static byte[] SignData(byte[] data)
    {
      using (HMACSHA256 hmac = new HMACSHA256(macKeySession))
      {
        // The output is the ciphertext followed by the 32-byte tag. For example, 48 bytes of
        // ciphertext give an 80-byte result.
        byte[] mac = hmac.ComputeHash(data);
        byte[] result = new byte[data.Length + mac.Length];
        Buffer.BlockCopy(data, 0, result, 0, data.Length);
        Buffer.BlockCopy(mac, 0, result, data.Length, mac.Length);
        return result;
      }
    }

    // Checks and removes the keyed hash from the encrypted session data
    private static byte[] VerifyData(byte[] signed)
    {
      using (HMACSHA256 hmac = new HMACSHA256(macKeySession))
      {
        // HashSize is given in bits, so 256 / 8 gives the 32 tag bytes expected at the end of the
        // input.
        int macLength = hmac.HashSize / 8;
        // Input too short to hold a tag is rejected the same way as a wrong tag.
        if (signed.Length < macLength)
        {
          throw new CryptographicException();
        }
        byte[] data = new byte[signed.Length - macLength];
        Buffer.BlockCopy(signed, 0, data, 0, data.Length);
        byte[] expected = hmac.ComputeHash(data);
        int diff = 0;
        // Every tag byte is compared, and the differences are ORed together instead of returning
        // at the first mismatch, so the loop always runs all 32 steps.
        for (int i = 0; i < macLength; i++)
        {
          diff |= expected[i] ^ signed[data.Length + i];
        }
        if (diff != 0)
        {
          throw new CryptographicException();
        }
        return data;
      }
    }

    // This decrypts the token
    private static byte[] DecryptData(byte[] encryptedBytes, TokenType tokentype)
    {
      DESCryptoServiceProvider des = new DESCryptoServiceProvider();
      // Any non-Session type decrypts with the fixed static key and IV.
      ICryptoTransform oDesDecrypt = ((tokentype == TokenType.Session)) ? des.CreateDecryptor(keySession, IVSession) : des.CreateDecryptor(keyStatic, IVStatic);
      MemoryStream memoryStream = new MemoryStream();
      CryptoStream oDesStream = new CryptoStream(memoryStream, oDesDecrypt, CryptoStreamMode.Write);

      oDesStream.Write(encryptedBytes, 0, encryptedBytes.Length);
      // FlushFinalBlock processes the last block and strips its padding, so the output is shorter
      // than the input.
      oDesStream.FlushFinalBlock();

      return memoryStream.ToArray();
    }

    // This encryptes the token
    private static byte[] EncryptData(byte[] dataToEncrypt, TokenType tokentype)
    {
      DESCryptoServiceProvider des = new DESCryptoServiceProvider();
      ICryptoTransform desencrypt = ((tokentype == TokenType.Session)) ? des.CreateEncryptor(keySession, IVSession) : des.CreateEncryptor(keyStatic, IVStatic);

      MemoryStream memoryStream = new MemoryStream();
      CryptoStream cryptoStreamData = new CryptoStream(memoryStream, desencrypt, CryptoStreamMode.Write);
      cryptoStreamData.Write(dataToEncrypt, 0, dataToEncrypt.Length);
      // FlushFinalBlock pads the last block, so the ciphertext is a multiple of the 8-byte DES
      // block. For example, 20 bytes become 24, and 16 bytes also become 24.
      cryptoStreamData.FlushFinalBlock();

      return memoryStream.ToArray();
    }

    // This is so we wont need to cast EVERYTIME at the top of the code
    internal static string Encrypt(Token token)
    {
      // These overloads default to Session, so they sign the ticket and use the per-process keys.
      return Encrypt(token, TokenType.Session);
    }

    internal static Token Decrypt(string token)
    {
      return Decrypt(token, TokenType.Session);
    }

    internal static string Encrypt(Token token, TokenType tokentype)
    {
      // DatabaseAdminAuth and WindowsAdminAuth are not placed in the context, so a token returned
      // by Decrypt has both null.
      AuthenticationContext context = new AuthenticationContext(token.User, token.KnowledgeVault, token.Permissions, token.Timestamp);
      return EncryptProperties(context, tokentype);
    }

    internal static Token Decrypt(string token, TokenType tokentype)
    {
      AuthenticationContext context = DecryptProperties(token, tokentype);
      return new Token(context.m_user, context.m_knowledgeVault, context.m_permissions, context.m_timeStamp);
    }

    // This gets the Permission Id from the permissions ArrayList, used by constructors
    private static long[] GetPermissions(ArrayList permissions)
    {
      // An empty list gives an empty array, and any element that is not a Permission makes the
      // cast throw.
      long[] ids = new long[permissions.Count];
      for (int i = 0; i < permissions.Count; i++)
      {
        ids[i] = ((Permission)permissions[i]).Id;
      }
      return ids;
    }
    #endregion ////////////////////////
    #region Data Members

    // Declare variables
    private static byte[] keySession;
    private static byte[] IVSession;
    private static byte[] macKeySession;
    private static byte[] keyStatic;
    private static byte[] IVStatic;

    private User m_user;
    private KnowledgeVault m_knowledgeVault;
    private DateTime m_timeStamp;
    private long[] m_permissions;

    internal DatabaseAuth DatabaseAdminAuth;
    internal WindowsIdentity WindowsAdminAuth;
    #endregion ////////////////////////

  }
}
