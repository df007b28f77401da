/*
 * Registers MyApplication as the extension application. Initialize builds a form and reads a
 * MainForm resource string in the product's locale culture, and Terminate does nothing.
 */
using Autodesk.AutoCAD.Runtime;
using System.Windows.Forms;
using System.Resources;
using System.Globalization;
using Autodesk.AutoCAD.DatabaseServices;

[assembly: ExtensionApplication(typeof(Autodesk.AutoCAD.LayerManager.MyApplication))]

namespace Autodesk.AutoCAD.LayerManager
{ 
 public class MyApplication : IExtensionApplication
 {

  public void Terminate() {}

  public void Initialize()
  {
   System.Windows.Forms.Form form_ = new Form();
   ResourceManager resm = new ResourceManager(typeof (Autodesk.AutoCAD.LayerManager.MainForm));
   string strx = resm.GetString("panel_.AccessibleDescription", new CultureInfo(SystemObjects.DynamicLinker.ProductLcid, true));
  }
 }
}
