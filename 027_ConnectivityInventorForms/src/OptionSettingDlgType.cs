/*
 * Names five option dialog kinds: check-in, check-out and undo check-out, with close and open
 * variants.
 */
using Connectivity.Explorer.Framework;
using System.Windows.Forms;

using Connectivity.Common;

namespace Connectivity.Inventor.Forms
{
   #region OptionSettingsDialog

    public enum OptionSettingDlgType
    {
        CheckInDlg,
        CheckInDlgOnFileClose,
        CheckOutDlg,
        CheckOutDlgOnFileOpen,
        UndoCheckOutDlg
    }
    #endregion
}
