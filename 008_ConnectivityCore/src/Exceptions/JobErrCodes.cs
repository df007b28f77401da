/*
 * Job handler failure codes, numbered explicitly from 600 through 603.
 */
namespace Connectivity.Core.Exceptions
{
    public enum JobErrCodes
    {
        JobConfigurationError = 600,
        FailureToLoadJobHandler =601,
        DuplicateJobHandlerIdFound = 602,
        JobIdNotFound = 603,
    }
}
