/*
 * An exception for document-service errors that carries a DocServiceErrCodes code, optional string
 * parameters and an optional inner exception, all handed to EncodableException.
 */
using System;
using Connectivity.Core.Exceptions;

namespace Connectivity.Document.Util
{
    [Serializable]
    public class DocumentException : EncodableException
    {
        /// <summary>
        /// Needed for deserialization because the class is marked Serializable.
        /// </summary>
        protected DocumentException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }
        public DocumentException(DocServiceErrCodes code) : base(code) { }
        public DocumentException(DocServiceErrCodes code, Exception e) : base(code, e) { }
        public DocumentException(DocServiceErrCodes code, string[] param) : base(code, param) { }
        /// <summary>
        /// Wraps the single parameter in a one-element array.
        /// </summary>
        public DocumentException(DocServiceErrCodes code, string param) : base(code, new string[] { param }) { }
        public DocumentException(DocServiceErrCodes code, string[] param, Exception e) : base(code, param, e) { }
    }
}
