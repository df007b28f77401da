/*
 * Shows one shared option dialog, created on the first call and reused afterwards, and returns its
 * result.
 */
using System.Windows.Forms;
using Connectivity.CVC.Forms;

class CWrappedOptionDlg
{
    private static OptionDlg m_pOptionDlg = null;

    public CWrappedOptionDlg()
    {
    }

    public static DialogResult ShowDialog(bool bSupportPublishDWF, bool bSupportDepedency, bool bSupportDeleteLocalCopy)
    {
        if (null == m_pOptionDlg)
        {
            // The flags count only at creation; later calls reuse the dialog with its first flags.
            m_pOptionDlg = new OptionDlg(bSupportPublishDWF, bSupportDepedency, bSupportDeleteLocalCopy);
        }
        m_pOptionDlg.ShowDialog();

        return m_pOptionDlg.DialogResult;
    }
}
