/*
 * Describes one version-to-version migration read from XML by XmlSerializer: a Migration holds
 * From, To and Type attributes and an ordered list of steps, each a script, a code type or a
 * no-op. The string setters parse the attribute text into VaultVersion or KnowledgeDatabaseType
 * and wrap any parse failure in a CoreException with MigrationXmlError. The typed getters raise
 * the same error when an attribute was never set. Each step turns itself into a MigrationOperation
 * through LoadOperation, and MigrationDeserializer reads a whole file into a Migrations root
 * object.
 */
namespace Connectivity.Core.Operations
{
	using System;
	using System.Collections;
	using System.IO;
	using System.Reflection;
	using System.Xml;
	using System.Xml.Serialization;

	using Connectivity.Core.DataAccess;
	using Connectivity.Core.Exceptions;
	using Connectivity.Core.Objects;



    ///<summary> This class describes a data migration from
    /// one version of Vault to a new version.  It parses the
    /// Migrations.xml passed in as described in
    /// Migration.xsd.
    ///</summary>
    /// 

    public class Migration
    {
        /// <summary>
        /// A null version field or an Unknown type means the attribute was absent; the typed
        /// getters below test exactly these values.
        /// </summary>
        private VaultVersion m_toVersion = null;
        private VaultVersion m_fromVersion = null;
        private KnowledgeDatabaseType m_databaseType = KnowledgeDatabaseType.Unknown;


        [XmlAttribute]
        public String From
        {
            get
            {
                return (m_fromVersion != null) ? m_fromVersion.ToString() : String.Empty;
            }
            set
            {
                try
                {
                    // Wrapping here makes a malformed version string in the XML fail as a
                    // migration XML error instead of a raw parse exception.
                    m_fromVersion = new VaultVersion(value);
                }
                catch (Exception e)
                {
                    throw new CoreException(CoreErrCodes.MigrationXmlError, e);
                }
            }
        }


        [XmlAttribute]
        public String To
        {
            get
            {
                return (m_toVersion != null) ? m_toVersion.ToString() : String.Empty;
            }
            set
            {
                try
                {
                    m_toVersion = new VaultVersion(value);
                }
                catch (Exception e)
                {
                    throw new CoreException(CoreErrCodes.MigrationXmlError, e);
                }
            }
        }

        [XmlAttribute]
        public String Type
        {
            get
            {
                return m_databaseType.ToString();
            }
            set
            {
                try
                {
                    // Enum.Parse is case-sensitive in this overload, so a type name in different
                    // casing throws and is wrapped like any other bad value.
                    m_databaseType = (KnowledgeDatabaseType)Enum.Parse(
						typeof(KnowledgeDatabaseType), value);
                }
                catch (Exception e)
                {
                    throw new CoreException(CoreErrCodes.MigrationXmlError, e);
                }
            }
        }


        // These guys don't serialze
        [XmlIgnore]
        public KnowledgeDatabaseType KnowledgeDatabaseType
        {
            get
            {
                // Also fires when the XML explicitly says Type='Unknown', because that parses
                // successfully but is indistinguishable from an absent attribute.
                if (m_databaseType == KnowledgeDatabaseType.Unknown)
                    throw new CoreException(CoreErrCodes.MigrationXmlError, "Missing <Migration Type=''>.");
                return m_databaseType;
            }
        }


        [XmlIgnore]
        public VaultVersion FromVersion
        {
            get
            {
                if (m_fromVersion == null)
                    throw new CoreException(CoreErrCodes.MigrationXmlError, "Missing <Migration From=''>.");
                // Builds a new VaultVersion from the string form rather than returning the stored
                // field, so callers cannot change this migration's version through the result.
                return new VaultVersion(this.From);
            }
        }


        [XmlIgnore]
        public VaultVersion ToVersion
        {
            get
            {
                if (m_toVersion == null)
                    throw new CoreException(CoreErrCodes.MigrationXmlError, "Missing <Migration To=''>.");
                return new VaultVersion(this.To);
            }
        }


        [XmlIgnore]
        public bool IsTransactable
        {
            get
            {
                // The flag records whether any step is non-transactable, and the result is its
                // negation. Example: a ScriptStep plus a CodeStep whose attribute says false sets
                // the flag, so the migration reports false; a CodeStep without a Type throws here.
                bool fTransactable = false;

                foreach (Step step in Steps)
                {
                    if (step.IsTransactable == false)
                    {
                        fTransactable = true;
                    }
                }

                return (fTransactable == false);
            }
        }


        public bool Applicable(VaultVersion fromVersion, VaultVersion toVersion, KnowledgeDatabaseType kdbType)
        {
            // Applies when the requested start is at or below this From, the requested end is at
            // or above this To, and the database type matches. Example: with From 6.0.0 and To
            // 6.0.6, a request from 5.1 to 6.0.6 applies, but one starting at 6.0.1 does not. The
            // typed getters throw if any attribute is missing.
            return !(fromVersion > this.FromVersion ||
                toVersion < this.ToVersion ||
                kdbType != this.KnowledgeDatabaseType);
        }


        //// XML children

        [XmlElement(Type = typeof(ScriptStep))]
        [XmlElement(Type = typeof(CodeStep))]
        [XmlElement(Type = typeof(Noop))]
        public ArrayList Steps;

    }




	// This class will not be serialized, but is needed in MigrationOperation's constructor.
	// It defines which Vaults to apply the migration to.

	public class ApplyTo
	{

		[XmlAttribute("productname")]
		public String ProductName;

	}





	public abstract class Step
	{

		[XmlAttribute]
		public String Description;

		/// <summary>
		/// Every ApplyTo child element becomes one ApplyTo entry in this list, in document order.
		/// </summary>
		[XmlElement(ElementName = "ApplyTo", Type = typeof(ApplyTo))]
		public ArrayList Products;

		/// <summary>
		/// Each concrete step maps to exactly one operation; the database name is used only by
		/// steps that need it.
		/// </summary>
		public abstract MigrationOperation LoadOperation(String databaseName);

		// This guy doesn't Serialize, so skip the Connectivity.Core convention
		[XmlIgnore]
		public abstract bool IsTransactable
		{
			get;
		}

	}








	///<summary> This migration step describes a .sql file to
	/// execute.
	///</summary>

	public class ScriptStep : Step
	{

		[XmlAttribute]
		public String Script;

		[XmlIgnore]
		public override bool IsTransactable
		{
			get
			{
				return true;
			}
		}

		public override MigrationOperation LoadOperation(String databaseName)
		{
			// A missing Script attribute is reported only when the operation is loaded, not during
			// deserialization.
			if (Script == null || Script == String.Empty)
				throw new CoreException(CoreErrCodes.MigrationXmlError, "Missing <ScriptStep Script=''>.");
			return new ScriptMigrationOperation(Script);
		}

		public override String ToString()
		{
			return String.Format("ScriptMigrationOperation: {0}", Script);
		}

	}






	// This migration step describes a .NET class to
	// execute.

	public class CodeStep : Step
	{

		private Type m_type;

		[XmlAttribute]
		public String Type
		{
			get
			{
				return (m_type == null) ? String.Empty : m_type.FullName;
			}

			set
			{
				// Without an assembly-qualified name, Type.GetType searches only the calling
				// assembly and mscorlib, and this overload returns null rather than throwing when
				// nothing is found.
				m_type = System.Type.GetType(value);

				bool fValidOp = (m_type != null);
				if (fValidOp)
				{
					// GetInterface matches by full name, so the named type must implement
					// MigrationOperation as an interface.
					fValidOp = (null != m_type.GetInterface("Connectivity.Core.DataAccess.MigrationOperation"));
				}

				if (false == fValidOp)
				{
					throw new CoreException(
						CoreErrCodes.MigrationXmlError,
						"Cannot load MigrationObject from <CodeStep Type=''>: " + this.Type);
				}
			}
		}

		[XmlIgnore]
		public override bool IsTransactable
		{
			get
			{
				if (m_type == null)
				{
					throw new CoreException(CoreErrCodes.MigrationXmlError, "Missing <CodeStep Type=''>.");
				}

				// Only attributes declared directly on the type count, because inherit is false.
				// Zero or several matches fall back to transactable.
				Object[] attributes = m_type.GetCustomAttributes(typeof(TransactableOperationAttribute), false);

				if (1 != attributes.Length)
				{
					return true;
				}

				return ((TransactableOperationAttribute)attributes[0]).IsTransactable;
			}
		}

		public override MigrationOperation LoadOperation(String databaseName)
		{
			if (m_type == null)
			{
				throw new CoreException(CoreErrCodes.MigrationXmlError, "Missing <CodeStep Type=''>.");
			}

			// The type needs a public constructor that takes one string argument; the database
			// name is passed to it.
			return (MigrationOperation)Activator.CreateInstance(m_type, new object[] { databaseName });
		}

		public override String ToString()
		{
			return String.Format("CodeMigrationOperation: {0}", m_type.AssemblyQualifiedName);
		}
	}





	// This migration step executes no code per se, but signifies that
	// structurally nothing has changed between this version and the next.

	public class Noop : Step
	{

		[XmlIgnore]
		public override bool IsTransactable
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Every Noop step returns the same shared instance, and the database name is ignored.
		/// </summary>
		public override MigrationOperation LoadOperation(String databaseName)
		{
			// NoOpMigrationOperation is a stateless singlton.
			return NoOpMigrationOperation.Instance;
		}

		public override String ToString()
		{
			return String.Format("NoopMigrationOperation");
		}

	}




	///<summary> This class handles deserialization of Migration xml files,
	/// and requires a new schema to be created for each version of Vault
	/// that is released.
	///</summary>

	public class MigrationDeserializer : XmlSerializer
	{

		/// <summary>
		/// The root XML element is bound to Migrations, so each file must be a Migrations document.
		/// </summary>
		public MigrationDeserializer()
			: base(typeof(Connectivity.Core.Operations.Migrations))
		{
		}

		public Connectivity.Core.Operations.Migrations Deserialize(string xmlFile)
		{
			// The file is opened read-only. Errors from File.Open are outside the try and
			// propagate unwrapped. A deserialization failure is rethrown with only its message,
			// and a root of another type yields null through the as cast.
			using (FileStream fs = File.Open(xmlFile, FileMode.Open, FileAccess.Read))
			{
				try
				{
					return base.Deserialize(fs) as Migrations;
				}
				catch (Exception e)
				{
					throw new Connectivity.Core.Exceptions.CoreException(Connectivity.Core.Exceptions.CoreErrCodes.MigrationXmlError, "Migration deserializer: " + e.Message);
				}
			}
		}




        #region Optional Event Handlers to trap XML schema validation problems
        /// <summary>
        /// Reports the node's name, line, position and text so the offending spot in the migration
        /// file can be located.
        /// </summary>
        protected void unknownNode(Object sender, XmlNodeEventArgs e)
		{
			throw new Connectivity.Core.Exceptions.CoreException(Connectivity.Core.Exceptions.CoreErrCodes.MigrationXmlError, "Unknown Node: " + e.Name + " (" + e.LineNumber + ", " + e.LinePosition + "): '" + e.Text + "'");
		}

		protected void unknownAttribute(Object sender, XmlAttributeEventArgs e)
		{
			throw new Connectivity.Core.Exceptions.CoreException(Connectivity.Core.Exceptions.CoreErrCodes.MigrationXmlError, "Unknown Attribute: (" + e.LineNumber + ", " + e.LinePosition + ")");
		}

		protected void unknownElement(Object sender, XmlElementEventArgs e)
		{
			throw new Connectivity.Core.Exceptions.CoreException(Connectivity.Core.Exceptions.CoreErrCodes.MigrationXmlError, "Unknown Element: (" + e.LineNumber + ", " + e.LinePosition + ")");
		}

		protected void unknownUnrefObj(Object sender, UnreferencedObjectEventArgs e)
		{
			throw new Connectivity.Core.Exceptions.CoreException(Connectivity.Core.Exceptions.CoreErrCodes.MigrationXmlError, "Unknown Unreferenced Object");
		}

        /// <summary>
        /// Calls to this method are compiled only when the caller's build defines PEDANTIC. Once
        /// attached, each handler throws on the first unknown node, attribute, element or
        /// unreferenced object, instead of the serializer silently skipping it.
        /// </summary>
        [System.Diagnostics.Conditional("PEDANTIC")]
		protected void setHandlers() 
		{
			UnknownNode += new XmlNodeEventHandler(unknownNode);
			UnknownAttribute += new XmlAttributeEventHandler(unknownAttribute);
			UnknownElement += new XmlElementEventHandler(unknownElement);
			UnreferencedObject += new UnreferencedObjectEventHandler(unknownUnrefObj);
		}
        #endregion 

    }
}
