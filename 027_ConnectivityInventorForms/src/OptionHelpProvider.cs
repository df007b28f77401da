/*
 * Holds static help settings for the Inventor option dialogs: one help namespace shared by every
 * caller, a fixed KeywordIndex navigation mode, and one keyword string per dialog. The main
 * options dialog and the manage-prompts dialog each have a keyword. Five more settings keywords
 * match the OptionSettingDlgType values by name. Nothing here opens help; callers read these
 * values and pass them on.
 */
using System.Windows.Forms;

namespace Connectivity.Inventor.Forms
{
    public class OptionHelpProvider
    {
        /// <summary>
        /// HelpType exposes this constant with no setter, so every dialog that uses this class
        /// shares the same navigation mode.
        /// </summary>
        const HelpNavigator m_helpType = HelpNavigator.KeywordIndex;
        const string m_optionDlgHelpKeyword = @"ID_IVOption.htm";
        const string m_managedPromptDlgHelpKeyword = @"ID_manage_prompts.htm";
        const string m_checkInSettingsDlgHelpKeyword = @"ID_IVOptionSettingsForCheckIn.htm";
        const string m_checkInCloseSettingsDlgHelpKeyword = @"ID_IVOptionSettingsForCheckInClose.htm";
        const string m_checkOutSettingsDlgHelpKeyword = @"ID_IVOptionSettingsForCheckOut.htm";
        const string m_checkOutOpenSettingsDlgHelpKeyword = @"ID_IVOptionSettingsForCheckOutOpen.htm";
        const string m_undoCheckOutSettingsDlgHelpKeyword = @"ID_IVOptionSettingsForUndoCheckOut.htm";
        /// <summary>
        /// Static and never assigned in this class, so HelpNamespace returns null until a caller
        /// sets it, and one value then serves all dialogs.
        /// </summary>
        static string m_helpNamespace;

        public static string HelpNamespace
        {
            get { return m_helpNamespace; }
            set { m_helpNamespace = value; }
        }

        public static HelpNavigator HelpType
        {
            get { return m_helpType; }
        }
        
        public static string OptionDlgHelpKeyword
        {
            get { return m_optionDlgHelpKeyword; }
        }

        public static string ManagedPromptDlgHelpKeyword
        {
            get { return m_managedPromptDlgHelpKeyword; }
        }
        public static string CheckInSettingsDlgHelpKeyword
        {
            get { return m_checkInSettingsDlgHelpKeyword; }
        }

        public static string CheckInCloseSettingsDlgHelpKeyword
        {
            get { return m_checkInCloseSettingsDlgHelpKeyword; }
        }

        public static string CheckOutSettingsDlgHelpKeyword
        {
            get { return m_checkOutSettingsDlgHelpKeyword; }
        }
        public static string CheckOutOpenSettingsDlgHelpKeyword
        {
            get { return m_checkOutOpenSettingsDlgHelpKeyword; }
        }
        public static string UndoCheckOutSettingsDlgHelpKeyword
        {
            get { return m_undoCheckOutSettingsDlgHelpKeyword; }
        }
    }
}
