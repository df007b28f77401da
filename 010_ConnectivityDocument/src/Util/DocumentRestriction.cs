/*
 * Defines the document-specific restriction types. DocumentRestriction stores a
 * DocumentRestrictionCodes value as an int in the base Restriction and casts it back on read.
 * DocumentRestrictions is a typed collection over Restrictions, and
 * EncodableDocumentRestrictionsException wraps such a collection so it can be raised as an error.
 * PurgeRestriction is a separate value holder that shares no base type with the others.
 */
using System.Collections.Generic;
using Connectivity.Core.Exceptions;

namespace Connectivity.Document.Util
{
    /// <summary>
    /// Its values are set only in the constructor and are exposed through read-only properties.
    /// </summary>
    public class PurgeRestriction
    {
        int m_code;
        long m_masterId;
        long m_iterationId;
        int m_iterationNumber;
        string m_param;
        string m_param2;
        public PurgeRestriction(int code, long masterId, long iterationId, int iterationNumber, string param, string param2)
        {
            m_code = code;
            m_masterId = masterId;
            m_iterationId = iterationId;
            m_iterationNumber = iterationNumber;
            m_param = param;
            m_param2 = param2;
        }

        public int Code { get { return m_code; } }
        public long MasterId { get { return m_masterId; } }
        public long IterationId { get { return m_iterationId; } }
        public int IterationNumber { get { return m_iterationNumber; } }
        public string Param { get { return m_param; } }
        public string Param2 { get { return m_param2; } }
    }

    [System.Serializable]
    public class DocumentRestriction : Restriction
    {
        /// <summary>
        /// The enum code is stored as an int, and the parameters are passed through unchanged.
        /// </summary>
        public DocumentRestriction(DocumentRestrictionCodes code, long offendingMasterId, params object[] paramList) : base((int)code, offendingMasterId, paramList)
        { }

        /// <summary>
        /// Hides the base int Code, so the enum is returned only when the object is accessed
        /// through a DocumentRestriction reference.
        /// </summary>
        public new DocumentRestrictionCodes Code 
        { 
            get 
            {
                return (DocumentRestrictionCodes)base.Code; 
            }
        }
    }

    [System.Serializable]
    public class DocumentRestrictions : Restrictions
    {
        /// <summary>
        /// The getter's cast throws InvalidCastException if an element is not a
        /// DocumentRestriction.
        /// </summary>
        public new DocumentRestriction this[int index] { get { return (DocumentRestriction)base[index]; } set { base[index] = value; } }

        /// <summary>
        /// Builds a DocumentRestriction from the given parts and appends it.
        /// </summary>
        public void Add(DocumentRestrictionCodes code, long offendingMasterId, params object[] paramList)
        {
            base.Add(new DocumentRestriction(code, offendingMasterId, paramList));
        }
        public void Add(DocumentRestriction restriction)
        {
            base.Add(restriction);
        }
        /// <summary>
        /// Hands the whole collection to the base Add.
        /// </summary>
        public void Add(DocumentRestrictions restrictions)
        {
            base.Add(restrictions);
        }
        public void Remove(DocumentRestriction restriction)
        {
            base.Remove(restriction);
        }
    }

    [System.Serializable]
    public class EncodableDocumentRestrictionsException : EncodableRestrictionsException
    {
        /// <summary>
        /// Always uses the RESTRICTED_ROLLBACK error code and passes the restrictions on as the
        /// base Restrictions type.
        /// </summary>
        public EncodableDocumentRestrictionsException(DocumentRestrictions restrictions) : base(DocServiceErrCodes.RESTRICTED_ROLLBACK, (Restrictions)restrictions)
        {

        }

        protected EncodableDocumentRestrictionsException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
        }

    }
}
