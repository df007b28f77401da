namespace Connectivity.Core.Exceptions
{
    /// <summary>
    /// Defines workflow specific error codes.
    /// </summary>
    public enum WorkflowErrCodes
    {
        /// <summary>
        /// Thrown when client attempts to name a new routing the
        /// same name as another existing routing.
        /// </summary>
        DuplicateRoutingName = 400,

        /// <summary>
        /// Workflow codes run from 400 to 409 without gaps.
        /// </summary>
        IncompleteRouting = 401,

        DeactivateRoutingFailed = 402,

        DeleteRoutingFailed = 403,

        SetDefaultRoutingFailed = 404,

        ActionDenied = 405,

        ActionAlreadyPerformed = 406,

        BadRoutingName = 407,

        BadRoutingNameLength = 408,
        InvalidWorkflow = 409,   
    }


}
