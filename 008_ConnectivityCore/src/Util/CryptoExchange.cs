/*
 * Holds a DES key and IV pair that can be generated fresh, carried as XML attributes, and used to
 * encrypt, decrypt, sign and verify byte arrays. Sign is plain encryption with the pair, and
 * Verify decrypts the signature and compares it with the data, so both sides need the same key and
 * IV.
 */
using System.IO;
using System.Security.Cryptography;
using System.Xml;
using System.Xml.Serialization;

namespace Connectivity.Core.Util
{
	[XmlRoot("CryptoExchange")]
	public class CryptoExchange
	{
		/// <summary>
		/// XmlSerializer writes byte arrays held in attributes as base64 text.
		/// </summary>
		[XmlAttribute("key")]
		public byte[] Key;
		[XmlAttribute("iv")]
		public byte[] IV;

		#region Constructors

		public CryptoExchange()
		{
			// Default constructor needed for XmlSerializer
		}

		public CryptoExchange(byte[] key, byte[] iv)
		{
			this.Key = key;
			this.IV = iv;
		}

		#endregion

		#region Statics

		public static CryptoExchange Generate()
		{
			DESCryptoServiceProvider csp = new DESCryptoServiceProvider();
			return new CryptoExchange(csp.Key, csp.IV);
		}

		public static string SerializeToXML(CryptoExchange exchange)
		{
			XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
			// Mapping the empty prefix to the empty namespace keeps the xmlns declarations off the
			// root element.
			ns.Add("",""); 
			StringWriter sw = new StringWriter();
			XmlSerializer xser = new XmlSerializer(typeof(CryptoExchange));
			xser.Serialize(sw, exchange, ns);
			return sw.ToString();
		}

		public static CryptoExchange DeserializeFromXML(string xml)
		{
			StringReader sr = new StringReader(xml);
			XmlSerializer xser = new XmlSerializer(typeof(CryptoExchange));
			return xser.Deserialize(sr) as CryptoExchange;
		}

		#endregion

		#region Public Methods

		public byte[] Decrypt(byte[] encryptedBytes)
		{
			DESCryptoServiceProvider csp = new DESCryptoServiceProvider();
			MemoryStream msDecrypted = new MemoryStream();
			ICryptoTransform dec = csp.CreateDecryptor(this.Key, this.IV);
			CryptoStream csDecrypt = new CryptoStream(msDecrypted, dec, CryptoStreamMode.Write);
			csDecrypt.Write(encryptedBytes, 0, encryptedBytes.Length);
			// FlushFinalBlock adds padding on encrypt and removes it on decrypt; without it the
			// last block would be missing from the result.
			csDecrypt.FlushFinalBlock();
			return msDecrypted.ToArray();
		}

		public byte[] Encrypt(byte[] dataToEncrypt)
		{
			DESCryptoServiceProvider csp = new DESCryptoServiceProvider();
			MemoryStream msEncrypted = new MemoryStream();
			ICryptoTransform enc = csp.CreateEncryptor(this.Key, this.IV);
			CryptoStream csEncrypt = new CryptoStream(msEncrypted, enc, CryptoStreamMode.Write);
			csEncrypt.Write(dataToEncrypt, 0, dataToEncrypt.Length);
			csEncrypt.FlushFinalBlock();
			return msEncrypted.ToArray();
		}

		public bool Verify(byte[] data, byte[] signature)
		{
			
			// A signature that does not decrypt with valid padding can make Decrypt throw instead
			// of returning false.
			byte[] d = Decrypt(signature);
			// A length mismatch returns false before the byte loop; otherwise the first differing
			// byte ends the comparison.
			if (data.Length != d.Length)
				return false;

			for (int ix = 0; ix < data.Length; ix++)
			{
				if (data[ix] != d[ix])
					return false;
			}

			return true;
		}

		public byte[] Sign(byte[] data)
		{
			return Encrypt(data);
		}

		#endregion
	}
}
