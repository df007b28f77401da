using System.Threading;
using System.Resources;
using System.Collections.Specialized;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;



[assembly:ExtensionApplication(typeof(Autodesk.AutoCAD.AcDxPublishUi.MyApplication))]
namespace Autodesk.AutoCAD.AcDxPublishUi
{
	public class MyApplication : IExtensionApplication
	{
		/// <summary>
		/// Sets the UI culture from the product's language so the dialog's embedded resources match
		/// it.
		/// </summary>
		public void Initialize()
		{
			//set the Current Culture of this app to be the same as the products LCID
			Thread.CurrentThread.CurrentUICulture = new System.Globalization.CultureInfo(SystemObjects.DynamicLinker.ProductLcid, true);

			//instatiate the ResourceManager with the type inside the assembly (it will use our embedded resources in the assembly)
			ResourceManager rm = new ResourceManager(typeof(PublishBlockTemplateDialog));

			//force the ResourceManager to load all our resources
			rm.GetString("label1.AccessibleDescription", new System.Globalization.CultureInfo(SystemObjects.DynamicLinker.ProductLcid, true));

			// Registers the handler the publishing service calls to show this dialog.
			AcPublishServices.SetInvokePublishBlockTemplateDialogProc(new InvokePublishBlockTemplateDialog(InvokePublishBlockTemplateDialog));		}

		/// <summary>
		/// savedBlkFile stays empty unless the dialog ends with OK.
		/// </summary>
		public static bool InvokePublishBlockTemplateDialog(
			StringCollection srcDwgList, string blkfile, bool bEdit, out string savedBlkFile)
		{
			savedBlkFile = "";

			BlockTemplateDialogMgr dlg = new BlockTemplateDialogMgr();
			if (dlg.InvokeBlockTemplateDialog(srcDwgList, blkfile, bEdit))
			{
				savedBlkFile = dlg.GetBlockTemplateFilePath();
				return true;
			}

			return false;
		}

		public void Terminate()
		{
		}
	}
}
