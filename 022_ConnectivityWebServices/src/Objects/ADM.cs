/*
 * Builds the XML shape that names a server, a vault and an operation on an object, and renders the
 * same data as a URL query string. Acr owns an AcrOperations wrapper. The shown constructors
 * always put exactly one AcrOperation in it, and GetQueryString relies on that first element.
 * XmlSerializeException reports a server-side object that could not be converted into a web
 * object.
 */
using System;
using System.Xml.Serialization;

namespace Connectivity.Web.Services.Objects
{
	#region ADM
	/// <summary>
	/// Web-Service-friendly description of a server, vault and the operations on an object
	/// </summary>
	[XmlType("ADM")]
	public class Acr
	{
		[XmlElement(ElementName="Server")]
		public string m_server;

		[XmlElement(ElementName="Vault")]
		public string m_vault;

		[XmlElement(ElementName="Operations")]
        public AcrOperations m_operations;

        public Acr(string server, string vault, string objectType, string objectId, string command)
        {
            m_server = server;
            m_vault = vault;
            m_operations = new AcrOperations(objectType, objectId, command);
        }

        /// <summary>
        /// Without a command argument, the operation's m_command stays null and GetQueryString
        /// leaves out the Command pair.
        /// </summary>
        public Acr(string server, string vault, string objectType, string objectId)
        {
            m_server = server;
            m_vault = vault;
            m_operations = new AcrOperations(objectType, objectId);
        }

        /// <summary>
        /// Only the first operation is used, and each value is percent-escaped. For example, vault
        /// "My Vault", object id "42" and type "File" with no command give
        /// "Vault=My%20Vault&amp;ObjectID=42&amp;ObjectType=File".
        /// </summary>
        public string GetQueryString()
        {
            string str;
            AcrOperation firstOp = m_operations.m_operations[0];
            str = "Vault=" + Uri.EscapeDataString(m_vault);
            str += "&ObjectID=" + Uri.EscapeDataString(firstOp.m_objectId);
            str += "&ObjectType=" + Uri.EscapeDataString(firstOp.m_objectType);
            // The test is for null only: an empty command still appends "&Command=" with an empty
            // value.
            if (firstOp.m_command != null)
                str += "&Command=" + Uri.EscapeDataString(firstOp.m_command);
            return str;
        }
    }
	#endregion


    #region AdmOperations
	/// <summary>
	/// Web-Service-friendly list of operations
	/// </summary>
	[XmlType("Operations")]
    public class AcrOperations
    {
        [XmlElement(ElementName="Operation")]
        public AcrOperation[] m_operations;

        public AcrOperations(string objectType, string objectId, string command)
        {
            // Always a one-element array, so index 0 in GetQueryString exists for objects built
            // through these constructors.
            m_operations = new AcrOperation[1] { new AcrOperation(objectType, objectId, command) };
        }
        public AcrOperations(string objectType, string objectId)
        {
            m_operations = new AcrOperation[1] { new AcrOperation(objectType, objectId) };
        }
    }

	#endregion

    #region AdmOperation
	/// <summary>
	/// Web-Service-friendly operation on an object
	/// </summary>
	[XmlType("Operation")]
    public class AcrOperation
    {
        [XmlAttribute(AttributeName="ObjectType")]
        public string m_objectType;

        [XmlElement(ElementName="ObjectID")]
        public string m_objectId;

        [XmlElement(ElementName="Command")]
        public string m_command;

        public AcrOperation(string objectType, string objectId, string command)
        {
            m_objectType = objectType;
            m_objectId = objectId;
            m_command = command;
        }

        /// <summary>
        /// Leaves m_command at its default null, which is what GetQueryString tests for.
        /// </summary>
        public AcrOperation(string objectType, string objectId)
        {
            m_objectType = objectType;
            m_objectId = objectId;
        }
    }
	#endregion

	#region XmlSerializeException
	/// <summary>
	/// Error message if the server-side object cannot be serialized or can not be
	///  converted into a valid web-service-friendly object type.
	/// </summary>
    public class XmlSerializeException : Connectivity.Core.Exceptions.EncodableException
	{
		/// <summary>
		/// Sets Params[0] to the full name of the type that failed, e.g.
		/// "Connectivity.Core.Objects.KnowledgeLibrary", for the error code's message.
		/// </summary>
		public XmlSerializeException(System.Type t)
			: base(Connectivity.Core.Exceptions.SerializeErrCodes.SerializeNullObject, new string[1])
		{
			this.Params[0] = t.FullName;
		}
	}
	#endregion
}
