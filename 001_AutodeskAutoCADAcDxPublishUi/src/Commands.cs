/*
 * Defines the PUBBLKDLG command, which opens the block template dialog for a new template with an
 * empty drawing list and no file path. It returns whether the dialog closed with OK.
 */
using System.Collections.Specialized;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.DataExtraction;


namespace Autodesk.AutoCAD.AcDxPublishUi
{
    public class Commands
    {
        [CommandMethod("PUBBLKDLG")] 
        static public bool PublishBlkDlg()
		{
            StringCollection srcList = new StringCollection();
            string blkfile = "";
            bool bEdit = false;
			BlockTemplateDialogMgr dlg = new BlockTemplateDialogMgr();

            bool bDlgRes = dlg.InvokeBlockTemplateDialog(srcList, blkfile, bEdit);
            return bDlgRes;
		}
	}
}
