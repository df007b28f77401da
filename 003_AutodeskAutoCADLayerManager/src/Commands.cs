/*
 * Defines the transparent LAYER command, which opens the layer manager form on the active
 * document's database. On the first invocation in the process it loads the extensions listed in
 * the registry. Current exposes the running Commands instance only while the command runs. The
 * sort property and direction are plain per-instance settings.
 */
using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Windows;
using System.Windows.Forms;
using System.ComponentModel;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.LayerManager
{
 /// <summary>
 /// Provides command(s) for accessing the Layer Manager dialog. 
 /// </summary>
 public class Commands
 {
  /// <summary>
  /// Static, so extension loading happens once per process however many Commands instances exist.
  /// </summary>
  private static bool firstInvoke_ = true;
  private PropertyDescriptor sortProperty_ = null;
  private ListSortDirection direction_ = ListSortDirection.Ascending;
  private static Commands current_;
  public PropertyDescriptor  SortProperty {
   get { return sortProperty_; }
   set { sortProperty_ = value; }
  }
  public ListSortDirection SortDirection {
   get { return direction_; }
   set { direction_ = value; }
  }
  public static Commands Current {
   get { return current_; }
  }
  private void LoadExtensions()
  {
   // Project extensions can be loaded by appending AcLayerManager to the registry entry - 
   // HKEY_LOCAL_MACHINE\Software\Wow6432Node\Autodesk\AutoCAD\R20.1\ACAD-3001:409\Applications\AcLayer\Extensions
   // Example: AcLayer Path for R20.1 :
   // Software\Wow6432Node\Autodesk\AutoCAD\R20.1\ACAD-3001:409\Applications\AcLayer\Extensions
   string sbPath = HostApplicationServices.Current.RegistryProductRootKey;
   // Relative to the product root key, opened under HKEY_LOCAL_MACHINE read-only.
   sbPath += "\\Applications\\AcLayer\\Extensions";
   using (Microsoft.Win32.RegistryKey k_ = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(sbPath, false))
   {
    // A missing key means no extensions are loaded and no error is raised.
    if (k_ != null)
    {
     string[] valueNames = k_.GetValueNames();
     for (int i = 0; i < valueNames.Length; i++)
     {
      // Each value's data goes to ExtensionLoader.Load. A failing entry, including a non-string
      // value whose cast throws, is swallowed so the remaining entries still load.
      try
      {
       ExtensionLoader.Load((string) k_.GetValue(valueNames[i]));
      }
      catch (System.Exception) 
      {
      }
     }
    }
   }
  }


  [CommandMethod("AcLayerCommands","layer","layer", CommandFlags.Transparent)]
  public void Layer()
  {
   // The finally block resets this to null even if the form throws, so Current is non-null only
   // during the command.
   current_ = this;
   try
   {
    if (firstInvoke_)
    {
     LoadExtensions();
     // Cleared only after LoadExtensions returns; if opening the key throws, the next invocation
     // tries again.
     firstInvoke_ = false;
    }

    Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.
            TransactionManager.EnableGraphicsFlush(true);
    MainForm.RunForm(Autodesk.AutoCAD.ApplicationServices.Application.MainWindow, Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database);
    // Reached only when RunForm returns without throwing.
    LayerUtilities.UseCurrentLayerFilter = true;
   }
   finally
   {
    current_ = null;
   }
  }
 }
}
