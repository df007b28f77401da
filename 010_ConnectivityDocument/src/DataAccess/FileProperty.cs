using System.Collections.Generic;

namespace Connectivity.Document.DataAccess
{
    /// <summary>
    /// Intrinsic IDs are negative and mostly grouped by tens. NumManualAttachments is -50 and sits
    /// among the -2x group, so list order does not follow value.
    /// </summary>
    public enum FileIntrinsicPropertyDefinitions
    {
        /// The file revision history shows the first and last user.
        CreateUserNamePropDefID = -10,

        /// The file revision history shows the first and last date.
        CreateDatePropDefID = -11,

        IterationNumberPropDefID = -20,
        CommentPropDefID = -21,
        NumManualAttachmentsPropDefID = -50,
        MaxIterationNumberPropDefID = -22,

        FileNamePropDefID = -30,
        CheckinDatePropDefID = -31,
        ModDatePropDefID = -32,
        ItemLinkedPropDefID = -33,

        CheckoutLocalSpecPropDefID = -40,
        CheckoutMachinePropDefID = -41,
        CheckoutUserNamePropDefID = -42,

        FileLocked = -43,

        /// Vault web screens do not necessarily use the second digit of the PropertyDefID
        FileHidden = -44,

        FileStatus = -45,
        FileClassification = -46,
    }

    /// <summary>
    /// Member order sets the implicit values 0 to 3.
    /// </summary>
    public enum FileMasterExtendedProperties
    {
        CheckoutLocalSpec, CheckoutMachine, CheckoutUserName, FileLocked
    }

    /// <summary>
    /// Member order sets the implicit values 0 to 3.
    /// </summary>
    public enum FileIterationExtendedProperties
    {
        // File name, when the file is checked-in
        ClientFileName,

        // Check in date
        CheckInDate,

        // File mod date
        ModDate,

        // Is the if the file is attached to an item
        ItemLinked
    }

    internal class FileProperties
    {
        /// <summary>
        /// These maps have no initializers and stay null until assigned.
        /// </summary>
        internal static Dictionary<string, int> FilePropertyNames;

        internal static Dictionary<string, int> IterationExtendedPropertyNames;

        internal static Dictionary<string, int> MasterExtendedPropertyNames;
    }
}
