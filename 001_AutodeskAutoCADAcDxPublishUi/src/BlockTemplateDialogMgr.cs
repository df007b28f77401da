/*
 * Opens the publish block template dialog, either from an existing template file or from an empty
 * template. In edit mode the file is loaded into a DrawingDataSet and its saved drawings are
 * appended to the caller's StringCollection, which is filled in place. The data set and list then
 * go to PublishBlockTemplateDialog, shown modally. The path the dialog reports is kept for
 * GetBlockTemplateFilePath, so that getter only has a value after InvokeBlockTemplateDialog
 * returns. Static helpers add a drawing to a template and test whether a string names a drawing.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.IO;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.DataExtraction;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Exception = System.Exception;


namespace Autodesk.AutoCAD.AcDxPublishUi
{
	public class BlockTemplateDialogMgr
	{
		private DrawingDataSet mDrawingDataSet;
		private StringCollection mDwgList;
		private string sBlkFilePath = "";

		public BlockTemplateDialogMgr()
		{
		}
		
		public bool InvokeBlockTemplateDialog(StringCollection dwgList, string blkFile, bool bEdit)
		{
			mDwgList = dwgList;
			// A template is loaded only in edit mode with a non-empty path; otherwise a new empty
			// template is used.
			if (bEdit && blkFile.Length > 0)
			{
				FileInfo fileInfo = new FileInfo(blkFile);
				if (fileInfo.Exists)
				{
					try 
					{
						Template template = null;
						template = Template.FromFile(blkFile);
						// A null template shows the error box and returns false without opening
						// the dialog.
						if (template == null)
						{
							MessageBox.Show(
								LocalResources.GetString("TemplateBad"),
								String.Format(LocalResources.GetString("MsgTitle"), HostApplicationServices.Current.Product.ToString()),
								MessageBoxButtons.OK);

							return false;
						}

						mDrawingDataSet = new DrawingDataSet(template);
						// A current-drawing-only template is widened: the flag is cleared and the
						// list is replaced by just the active document's name.
						if (mDrawingDataSet.Template.ExtractSettings.Drawings.CurrentDwgOnly)
						{
							mDrawingDataSet.Template.ExtractSettings.Drawings.CurrentDwgOnly = false;
							mDwgList.Clear();
							mDwgList.Add(Application.DocumentManager.MdiActiveDocument.Name);
						}
						else
						{
							// The list is not cleared here, so entries the caller passed in stay
							// ahead of the template's drawings.
							foreach(object o in mDrawingDataSet.Template.ExtractSettings.Drawings)
							{
								DebugUtil.Assert(o is string);
								if(o is string)
								{
									string str = (o as string);
									if (!isDwgName(str))
									{
										// For example, "plan.dwt" becomes the active window's
										// caption; other non-drawing names are added unchanged.
										if (str.ToLower().EndsWith(".dwt") || str.ToLower().EndsWith(".sv$"))
										{
											Document doc = Application.DocumentManager.MdiActiveDocument;
											str = doc.Window.Text;
										}
									}

									mDwgList.Add(str);
								}
							}
						}
					}
					catch(Exception ex)
					{
						// Any load failure gets the same message and a false result.
						if (ex != null)
						{
							MessageBox.Show(
								LocalResources.GetString("TemplateBad"),
								String.Format(LocalResources.GetString("MsgTitle"), HostApplicationServices.Current.Product.ToString()),
								MessageBoxButtons.OK);

							return false;
						}
					}
				}
			}
			else
			{
				// New Template (empty)
				mDrawingDataSet = new DrawingDataSet( new Template() );

				if (mDwgList.Count > 0)
				{
					foreach (string dwg in mDwgList)
					{
						FileInfo info = new FileInfo(dwg.ToLower());
						string ext = info.Extension;
					}
				}
			}

			PublishBlockTemplateDialog dlg = new PublishBlockTemplateDialog(mDrawingDataSet, mDwgList, blkFile, bEdit );

			DialogResult	result;
			result = Application.ShowModalDialog( dlg );
			// The path is read whether the dialog was accepted or cancelled.
			sBlkFilePath = dlg.GetBlkFilePath();
			if( result == DialogResult.OK )
				return( true );
			else
				return( false );
		}

		public string GetBlockTemplateFilePath()
		{
			return sBlkFilePath;
		}
		public static void AddDwgToTemplate(string filepath, Template template)
		{
			// Check if the drawing is already open and add the database if so
			Hashtable openDrawings = Util.GetOpenDrawings();
			// Open drawings are keyed by lower-case path, so the lookup ignores case. A drawing
			// that is not open but matches the unsaved active document adds that document's
			// database; anything else is added as a plain path.
			if(openDrawings.Contains(filepath.ToLower()))
			{
				((IDxSet)template.ExtractSettings.Drawings).Add(openDrawings[filepath.ToLower()]);
			}
            else if(!File.Exists(filepath) && Application.DocumentManager.MdiActiveDocument.Name.ToLower() == filepath.ToLower())
            {
				template.ExtractSettings.Drawings.Add(Application.DocumentManager.MdiActiveDocument.Database);
            }
			else 
			{
				template.ExtractSettings.Drawings.Add(filepath);
			}
		}

		public static bool isDwgName(string str)
		{
			if (str == null || str.Length == 0)
				return false;

			// For example, "Drawing1.dwg" with no file on disk passes the "drawing" prefix test. A
			// full path to the same name does not, because the prefix is checked on the whole
			// string.
			if (str.ToLower().EndsWith(".dwg"))
			{
				if (File.Exists(str))
				{
					return true;
				}
				else
				{
					if (str.ToLower().StartsWith("drawing"))
					{
						return true;
					}
				}
			}

			return false;
		}
	}
}
