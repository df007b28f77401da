namespace Connectivity.CVC.Forms
{
    /// <summary>
    /// Specifies the type of option setting dialog.
    /// </summary>
    public enum OptionSettingDlgType
    {
        /// <summary>
        /// the check in dialog
        /// </summary>
        CheckInDlg,

        /// <summary>
        /// the check in dialog when closing files
        /// </summary>
        CheckInDlgOnFileClose,

        /// <summary>
        /// the check out dialog
        /// </summary>
        CheckOutDlg,

        /// <summary>
        /// the check out dialog when opening files
        /// </summary>
        CheckOutDlgOnFileOpen,

        /// <summary>
        /// the check out dialog when performing undo check out
        /// </summary>
        UndoCheckOutDlg,
    };
}
