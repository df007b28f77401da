using System;

namespace Connectivity.Core.Objects
{
	/// <summary>
	/// The attribute applies to the class, so instances can be serialized.
	/// </summary>
	[Serializable]
	/// <summary>
	/// Represents a specific version of the Vault, made of a major, minor and schema 
	/// versions according to the pattern: Major.Minor.SchemaVersion.
	/// </summary>
	public class VaultVersion
	{
		#region Fields

		private Int64 m_majorVersion;
		private Int64 m_minorVersion;
		private Int64 m_schemaVersion;

		#endregion


		#region Constructors
		
		/// <summary>
		/// Creates a new instance of the VaultVersion class.
		/// </summary>
		/// <param name="majorVersion">The new instance's initial MajorVersion value.</param>
		/// <param name="minorVersion">The new instance's initial MinorVersion value.</param>
		/// <param name="schemaVersion">The new instance's initial SchemaVersion value.</param>
		public VaultVersion(long majorVersion, long minorVersion, long schemaVersion)
		{
			m_majorVersion = majorVersion;
			m_minorVersion = minorVersion;
			m_schemaVersion = schemaVersion;
		}


		public VaultVersion(VaultVersion ver)
		{
			this.m_majorVersion = ver.MajorVersion;
			this.m_minorVersion = ver.MinorVersion;
			this.m_schemaVersion = ver.SchemaVersion;
		}


		/// <summary>
		/// Parses "Major.Minor.Schema", e.g. "5.1" gives 5.1.0: missing parts stay 0 and parts
		/// after the third are ignored. A non-numeric part makes Int64.Parse throw.
		/// </summary>
		public VaultVersion(string versionStr)
		{
			string[] aVerComponents = versionStr.Split('.');

			for (int i = 0;i < aVerComponents.Length; i++)
			{
				if (i == 0)
				{
					this.m_majorVersion = System.Int64.Parse(aVerComponents[i]);
				}
				else if (i == 1)
				{
					this.m_minorVersion = System.Int64.Parse(aVerComponents[i]);
				}
				else if (i == 2)
				{
					this.m_schemaVersion = System.Int64.Parse(aVerComponents[i]);
				}
			}
		}
		
		#endregion

		#region Properties
		
		/// <summary>
		/// Gets the instance's MajorVersion value.
		/// </summary>
		public long MajorVersion
		{
			get
			{
				return m_majorVersion;
			}
		}


		/// <summary>
		/// Gets the instance's MinorVersion value.
		/// </summary>
		public long MinorVersion
		{
			get
			{
				return m_minorVersion;
			}
		}


		/// <summary>
		/// Gets the instance's SchemaVersion value.
		/// </summary>
		public long SchemaVersion
		{
			get
			{
				return m_schemaVersion;
			}
		}
		
		#endregion

		/// <summary>
		/// Determines if the instance's MajorVersion and MinorVersion values
		/// are equal to the ones passed as parameters.
		/// </summary>
		/// <param name="majorVersion">The value to compare against the instance's MajorVersion value.</param>
		/// <param name="minorVersion">The value to compare against the instance's MinorVersion value.</param>
		/// <returns>True if the values are equal; False otherwise.</returns>
		public bool Equals(long majorVersion, long minorVersion)
		{
			// Ignores SchemaVersion, so 5.1.3 matches (5, 1).
			return majorVersion == m_majorVersion && minorVersion == m_minorVersion;
		}


		/// <summary>
		/// Determines if the VaultVersion passed as parameter
		/// is equal to the instance's value.
		/// </summary>
		/// <param name="obj">The VaultVersion to compare against the instance's value.</param>
		/// <returns>True if the values are equal; False otherwise.</returns>
		public override bool Equals(object obj)
		{
			if(obj == null)
			{
				return false;
			}
			
			VaultVersion version = obj as VaultVersion;
			
			// The cast to object keeps this check from calling the overloaded == operator, which
			// would recurse.
			if((object)version == null)
			{
				return false;
			}
			
			return (this.MajorVersion == version.MajorVersion) && (this.MinorVersion == version.MinorVersion) && (this.SchemaVersion == version.SchemaVersion);
		}
		

		/// <summary>
		/// Determines if the VaultVersion passed as parameter
		/// is equal to the instance's value.
		/// </summary>
		/// <param name="version">The VaultVersion to compare against the instance's value.</param>
		/// <returns>True if the values are equal; False otherwise.</returns>
		public bool Equals(VaultVersion version)
		{
			// The cast to object avoids calling the overloaded == operator from inside Equals.
			if((object)version == null)
			{
				return false;
			}
			
			return (this.MajorVersion == version.MajorVersion) && (this.MinorVersion == version.MinorVersion) && (this.SchemaVersion == version.SchemaVersion);
		}


		/// <summary>
		/// Gets the instance's hash value.
		/// </summary>
		/// <returns>The instance's hash code.</returns>
		public override int GetHashCode()
		{
			// XOR of the three parts, so equal versions always hash equally. For example, 1.2.3
			// hashes to 1^2^3 = 0.
			return System.Convert.ToInt32(m_majorVersion) ^ System.Convert.ToInt32(m_minorVersion) ^ System.Convert.ToInt32(m_schemaVersion);
		}

		
		#region Operators

		public static bool operator == (VaultVersion x, VaultVersion y)
		{
			// Covers two nulls and same-instance comparisons before any member is read.
			if (Object.ReferenceEquals(x, y))
			{
				return true;
			}
			
			if (((object) x == null) || ((object) y == null))
			{
				return false;
			}
			
			return (x.MajorVersion == y.MajorVersion) && (x.MinorVersion == y.MinorVersion) && (x.SchemaVersion == y.SchemaVersion);
		}
		
		public static bool operator != (VaultVersion x, VaultVersion y)
		{
			return !(x == y);
		}

		/// <summary>
		/// Compares major first, then minor, then schema. For example, 2.0.0 &gt; 1.9.99, and equal
		/// versions return false.
		/// </summary>
		public static bool operator > (VaultVersion x, VaultVersion y)
		{
			if (x.MajorVersion > y.MajorVersion)
			{
				return true;
			}
			
			if (x.MajorVersion < y.MajorVersion)
			{
				return false;
			}
			
			if (x.MinorVersion > y.MinorVersion)
			{
				return true;
			}
			
			if (x.MinorVersion < y.MinorVersion)
			{
				return false;
			}
			
			if (x.SchemaVersion > y.SchemaVersion)
			{
				return true;
			}
			
			if (x.SchemaVersion < y.SchemaVersion)
			{
				return false;
			}
			
			return false;
		}

		/// <summary>
		/// Derived from &gt; and ==, so the ordering stays consistent with the three-part
		/// comparison.
		/// </summary>
		public static bool operator < (VaultVersion x, VaultVersion y)
		{
			return !(x > y) && !(x == y);
		}

		public static bool operator >= (VaultVersion x, VaultVersion y)
		{
			return (x > y) || (x == y);
		}

		public static bool operator <= (VaultVersion x, VaultVersion y)
		{
			return (x < y) || (x == y);
		}
		
		#endregion

		public override string ToString()
		{
			// Round-trips with the string constructor, e.g. 5.1.20 prints "5.1.20".
			return string.Format("{0}.{1}.{2}", m_majorVersion, m_minorVersion, m_schemaVersion);
		}

		
		/// <summary>
		/// The VaultVersion value that represents the Zero value.
		/// </summary>
		public static readonly VaultVersion ZERO = new VaultVersion(0,0,0);
	}
}
