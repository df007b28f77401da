/*
 * Email failure codes numbered explicitly 501 through 506, so reordering members leaves each code
 * unchanged.
 */
namespace Connectivity.Core.Exceptions
{
    public enum EmailErrCodes
    {
        FailureToLoadEmailHandler = 501,
        ErrorSendingEmail = 502,
        ErrorInitializeEmailhandler = 503,
        EmailIsConfiguredAsDisabled= 504,
        InvalidAttachmentStream = 505,
        InvalidAttachmentName=506,
    }
}
