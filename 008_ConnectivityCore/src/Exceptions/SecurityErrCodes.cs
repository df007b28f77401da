namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// Surface method call error codes occurring in the Security Service.
    /// </summary>
    public enum SecurityErrCodes
    {
        /// <summary>
        /// Security codes use the 300 range; 305 is unassigned and 306/307 are declared after 309,
        /// so declaration order does not follow value order.
        /// </summary>
        BadAuthenticationToken = 300,
        InvalidUserPassword = 301,
        UserNotVaultMember = 302,
        PermissionDenied = 303,
        UserIsDisabled = 304,
        /// <summary>
        /// Valuta error to indicate that some restriction has prevented an operation.
        /// Restrictions must be communicated to the caller.
        /// </summary>
        RestrictionsOccurred = 308,
        FeatureNotAvailable = 309,
        /// <summary>
        /// 306 and 307 sit after 308 and 309 in the source; the explicit values, not the order,
        /// decide each code.
        /// </summary>
        IncompatibleKnowledgeVault = 306,
        IncompatibleKnowledgeMaster = 307,
        IncompatibleKnowledgeLibrary = 310,
        ERR_USER_UNAUTHORIZED = 311,
    }
}
