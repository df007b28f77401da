using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using Connectivity.Common.BatchPlot;
using Connectivity.Common.Utils;
using Connectivity.Explorer.BatchPlot;
using Connectivity.Explorer.Document;
using Connectivity.Services.Document;

/// <summary>
/// This handler uses alternative way to plot the dwg files.
/// </summary>

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	/// <summary>
	/// Drives one hidden AutoCAD instance, created on first use through App and shut down by
	/// Dispose. System variables changed at start-up are recorded so Dispose can put them back.
	/// </summary>
	public class AutocadPrintHandler : IPrintHandler, IDisposable
	{
		/// <summary>
		/// Controls the display of dialog boxes for some commands
		/// </summary>
		private const String CMDDIA = "CMDDIA";
		/// <summary>
		/// Controls behavior of alerts
		/// </summary>
		private const String EXPERT = "EXPERT";
		/// <summary>
		/// Controls the display of file navigation dialog boxes
		/// </summary>
		private const String FILEDIA = "FILEDIA";
		/// <summary>
		/// Controls entity selection function for showing underlying entities
		/// </summary>
		private const String SSLOCATE = "SSLOCATE";
		/// <summary>
		/// Displays a warning when opening a drawing with a private (proxy) object
		/// </summary>
		private const String PROXYNOTICE = "PROXYNOTICE";
		/// <summary>
		/// Web pages to attempt to locate unrecognized proxy objects when a drawing is open
		/// </summary>
		private const String PROXYWEBSEARCH = "PROXYWEBSEARCH";
		/// <summary>
		/// Controls background plotting.
		/// </summary>
		private const String BACKGROUNDPLOT = "BACKGROUNDPLOT";

		/// <summary>
		/// object represents AutoCAD program, and will be used to open dwg file and iterate the layouts. 
		/// This variable holds the whole AutoCAD program as what it shows on desktop.
		/// </summary>
		private AcadApplicationClass m_acadAppClass;
		/// <summary>
		/// object represents AutoCAD program, and will be used to open dwg file and iterate the layouts.
		/// This variable holds the underlying interface of AutoCAD program.
		/// </summary>
		private IAcadApplication m_acadApp;
		/// <summary>
		/// to simpify the code, a shared property is made to represent the value.Type.Missing, for the code is huge amount
		/// and neat look of code is good. Meanwhile, this is a object to send optionalable parameters to AutoCAD API.
		/// </summary>
		private object m_missingValue = Type.Missing;

		/// <summary>
		/// keep the original value of system variable
		/// </summary>
		private Dictionary<string, object> m_systemVariable = new Dictionary<string, object>();

		public AutocadPrintHandler()
		{
			m_acadAppClass = null;
			m_acadApp = null;
		}

		public void Dispose()
		{
			if (m_acadApp != null)
			{
				// The count is non-zero only after App has started AutoCAD and recorded the
				// variables, so a handler that never printed skips the restore.
				if (m_systemVariable.Count != 0)
				{
					try
					{
						// AutoCAD needs an active document to set up system variable.
						m_acadApp.Documents.Add("acad.dwt");
						// Runs against the document added just above, because the variables are
						// set through ActiveDocument. If anything here throws, the originals are
						// lost, but the catch still lets Quit run.
						RollbackVariables();
						m_acadApp.Documents.Close();
					}
					catch
					{
						// do not care about the exception.
					}
					finally
					{
						// Cleared in finally so a second Dispose call does not try to restore
						// again.
						m_systemVariable.Clear();
					}
				}

				m_acadApp.Quit();
				m_acadApp = null;
			}
		}

		/// <summary>
		/// Print a single page
		/// </summary>
		public void Print(Page setup)
		{
			System.IO.FileInfo fi = setup.File;
			// With a watermark or stamp, a separate file is plotted instead of the source. The
			// finally block deletes that file and never the source.
			if (setup.Watermark.Enabled || setup.Stamp.Enabled)
				fi = DwgPrintUtil.ApplyPlotSettings(setup);

			try
			{
				// Clears read-only and other attributes on whichever file is about to be opened.
				fi.Attributes = FileAttributes.Normal;

				AcadDocument doc = App.Documents.Open(fi.FullName, true, null);

				// A null layout means no sheet has that name. Nothing is plotted and no error is
				// raised.
				AcadLayout layout = GetLayout(doc, setup.Sheet);
				if (layout != null)
				{
					layout.ConfigName = setup.Device;
					try
					{
						// If the device has no such paper name, the layout keeps its current
						// media.
						layout.CanonicalMediaName = setup.Size.PaperName;
					}
					catch
					{
						//Do not need to care if media not found.
					}

					double height, width;

					layout.GetPaperSize(out width, out height);

					// A non-positive size falls back to 210 x 297, so the orientation test below
					// still has numbers to compare.
					if (height <= 0 || width <= 0)
					{
						height = 297;
						width = 210;
					}
					Connectivity.Common.BatchPlot.PageSetup.SetupOrientation orient;
					// The effective orientation depends on both paper shape and rotation. For
					// example, 297 x 210 paper at 0 or 180 degrees is landscape, but at 90 or 270
					// degrees it is portrait.
					if (layout.PlotRotation == AcPlotRotation.ac0degrees ||
						layout.PlotRotation == AcPlotRotation.ac180degrees)
					{
						if (width > height)
							orient = Connectivity.Common.BatchPlot.PageSetup.SetupOrientation.Landscape;
						else
							orient = Connectivity.Common.BatchPlot.PageSetup.SetupOrientation.Portrait;
					}
					else
					{
						if (width > height)
							orient = Connectivity.Common.BatchPlot.PageSetup.SetupOrientation.Portrait;
						else
							orient = Connectivity.Common.BatchPlot.PageSetup.SetupOrientation.Landscape;
					}
					if (orient != setup.Setup.Orientation)
					{
						// Any mismatch is fixed by switching between 0 and 90 degrees. A 180 or
						// 270 degree rotation is therefore replaced, not just flipped.
						if (layout.PlotRotation == AcPlotRotation.ac90degrees ||
							layout.PlotRotation == AcPlotRotation.ac270degrees)
							layout.PlotRotation = AcPlotRotation.ac0degrees;
						else
							layout.PlotRotation = AcPlotRotation.ac90degrees;
					}
					layout.PlotType = AcPlotType.acExtents;
					layout.CenterPlot = true;
					doc.Plot.NumberOfCopies = setup.Copies;
					// Must be true for StandardScale to apply. Scales not listed in the switch
					// fall back to scale to fit.
					layout.UseStandardScale = true;
					switch (setup.Setup.Scale)
					{
						case PageSetup.SetupScale.SizeToFit:
							layout.StandardScale = AcPlotScale.acScaleToFit;
							break;
						case PageSetup.SetupScale.Scale1_100:
							layout.StandardScale = AcPlotScale.ac1_100;
							break;
						case PageSetup.SetupScale.Scale1_50:
							layout.StandardScale = AcPlotScale.ac1_50;
							break;
						case PageSetup.SetupScale.Scale1_40:
							layout.StandardScale = AcPlotScale.ac1_40;
							break;
						case PageSetup.SetupScale.Scale1_30:
							layout.StandardScale = AcPlotScale.ac1_30;
							break;
						case PageSetup.SetupScale.Scale1_20:
							layout.StandardScale = AcPlotScale.ac1_20;
							break;
						case PageSetup.SetupScale.Scale1_16:
							layout.StandardScale = AcPlotScale.ac1_16;
							break;
						case PageSetup.SetupScale.Scale1_10:
							layout.StandardScale = AcPlotScale.ac1_10;
							break;
						case PageSetup.SetupScale.Scale1_8:
							layout.StandardScale = AcPlotScale.ac1_8;
							break;
						case PageSetup.SetupScale.Scale1_4:
							layout.StandardScale = AcPlotScale.ac1_4;
							break;
						case PageSetup.SetupScale.Scale1_2:
							layout.StandardScale = AcPlotScale.ac1_2;
							break;
						case PageSetup.SetupScale.Scale1_1:
							layout.StandardScale = AcPlotScale.ac1_1;
							break;
						case PageSetup.SetupScale.Scale2_1:
							layout.StandardScale = AcPlotScale.ac2_1;
							break;
						case PageSetup.SetupScale.Scale4_1:
							layout.StandardScale = AcPlotScale.ac4_1;
							break;
						case PageSetup.SetupScale.Scale8_1:
							layout.StandardScale = AcPlotScale.ac8_1;
							break;
						case PageSetup.SetupScale.Scale10_1:
							layout.StandardScale = AcPlotScale.ac10_1;
							break;
						case PageSetup.SetupScale.Scale100_1:
							layout.StandardScale = AcPlotScale.ac100_1;
							break;
						default:
							layout.StandardScale = AcPlotScale.acScaleToFit;
							break;
					}
					// BlackLine leaves the layout's plot style untouched. Grayscale and Monochrome
					// apply only if the device offers that table, but plotting with styles is
					// turned on either way.
					if (setup.Setup.Color != PageSetup.SetupColor.BlackLine)
					{
						var styles = (string[]) layout.GetPlotStyleTableNames();
						var lstStyles = new ArrayList(styles);
						if (setup.Setup.Color == PageSetup.SetupColor.Grayscale && lstStyles.Contains("Grayscale.ctb"))
							layout.StyleSheet = "Grayscale.ctb";
						if (setup.Setup.Color == PageSetup.SetupColor.Monochrome && lstStyles.Contains("monochrome.ctb"))
							layout.StyleSheet = "monochrome.ctb";
						layout.PlotWithPlotStyles = true;
					}
					// Restricts the plot to this single layout instead of the document's default
					// set.
					doc.Plot.SetLayoutsToPlot(new string[] {layout.Name});
					doc.Plot.PlotToDevice(m_missingValue);
					// The drawing is closed without saving, so layout changes never reach the
					// file.
					doc.Close(false, m_missingValue);
					App.Documents.Close();
				}
			}
			finally
			{
				// Deletes only the temporary settings file, never the original file.
				if (System.IO.File.Exists(fi.FullName) && fi.FullName != setup.File.FullName)
					System.IO.File.Delete(fi.FullName);
			}
		}

		/// <summary>
		/// Get the print handler capabilities
		/// </summary>
		public bool Supports(PrintHandlerCapabilities cap)
		{
			switch (cap)
			{
				case PrintHandlerCapabilities.MergeWatermarks:
				case PrintHandlerCapabilities.MergeStamps:
				case PrintHandlerCapabilities.EnumSheets:
				case PrintHandlerCapabilities.PlotPreview:
				case PrintHandlerCapabilities.RelatedFiles:
				case PrintHandlerCapabilities.ReferencedFiles:
				case PrintHandlerCapabilities.MergeStampValues:
				case PrintHandlerCapabilities.MergeStampValuesProperties:
				case PrintHandlerCapabilities.StampLayer:
				case PrintHandlerCapabilities.AttachStamp:
					return true;
				default:
					return false;
			}
		}

		/// <summary>
		/// Get the list of pages (layouts) of the file.
		/// </summary>
		public List<Page> Pages(FileInfo fi)
		{
			return DwgPrintUtil.GetLayouts(fi);
		}

		/// <summary>
		/// get FileVersion and related FileVersion, return the mapping
		/// </summary>
		/// <param name="files"></param>
		/// <param name="useRelatedDwf"></param>
		/// <returns></returns>
		public Dictionary<FileVersion, List<FileVersion>> GetRelatedFiles(List<FileVersion> files, bool useRelatedDwf)
		{
			// For each key, keeps only .dwf and .dwg references. With useRelatedDwf, these are
			// swapped for their associated dwf files plus whatever GetAssociatedDwfFiles returns
			// in referenced.
			var lstResults = new Dictionary<FileVersion, List<FileVersion>>();

			try
			{
				Dictionary<FileVersion, List<FileVersion>> dicReferenced =
					FileVersionUtil.GetReferencedFilesFromServer(files, true, null, null);

				List<FileVersion> lstRelated = new List<FileVersion>();

				foreach (FileVersion fv in dicReferenced.Keys)
				{
					var lst = new List<FileVersion>();

					// filter out only dwg and dwf files
					lstRelated = dicReferenced[fv];
					var lstCurrent = new List<FileVersion>();

					foreach (FileVersion f in lstRelated)
					{
						if (Connectivity.Common.Utils.Path.HasExtension(f.Name, ".dwf") ||
							Connectivity.Common.Utils.Path.HasExtension(f.Name, ".dwg"))
						{
							lstCurrent.Add(f);
						}
					}

					if (useRelatedDwf)
					{
						List<FileVersion> referenced = new List<FileVersion>();
						Dictionary<FileVersion, FileVersion> associated =
							FileVersionUtil.GetAssociatedDwfFiles(lstCurrent, ref referenced);
						lst.AddRange(referenced);
						foreach (FileVersion f in associated.Keys)
						{
							lst.Add(associated[f]);
						}
					}
					else
						lst.AddRange(lstCurrent);

					lstResults[fv] = lst;
				}
			}
			catch (Exception ex)
			{
				// Rethrowing this way resets the stack trace to this line.
				throw ex;
			}

			return lstResults;
		}

		public Dictionary<FileVersion, List<FileVersion>> GetReferencedFiles(List<FileVersion> files, bool useRelatedDwf)
		{
			// check if there's a cloaked one
			List<FileVersion> dwgs = new List<FileVersion>();
			List<FileVersion> cloaked = new List<FileVersion>();
			foreach (FileVersion fv in files)
			{
				// Cloaked files are not queried. They are added at the end with a null list, so
				// callers must handle null values.
				if (!fv.File.Cloaked)
					dwgs.Add(fv);
				else
					cloaked.Add(fv);
			}

			Dictionary<FileVersion, List<FileVersion>> results = new Dictionary<FileVersion, List<FileVersion>>();

			try
			{
				if (useRelatedDwf)
				{
					List<FileVersion> references = new List<FileVersion>();
					Dictionary<FileVersion, FileVersion> associated =
						FileVersionUtil.GetAssociatedDwfFiles(dwgs, ref references);

					Dictionary<FileVersion, List<FileVersion>> c =
						FileVersionUtil.GetReferencedFilesFromServer(references, false, null,
							FileVersionUtil.RemoveManualAddedFiles);

					foreach (FileVersion f in c.Keys)
					{
						results[f] = c[f];
					}

					foreach (FileVersion a in associated.Keys)
					{
						List<FileVersion> l = new List<FileVersion>();
						l.Add(associated[a]);
						// Each associated dwf maps to a one-item list holding itself. This
						// replaces any entry already added for the same key above.
						results[associated[a]] = l;
					}
				}
				else
					results = FileVersionUtil.GetReferencedFilesFromServer(dwgs, false, null,
						FileVersionUtil.RemoveManualAddedFiles);

				foreach (FileVersion f in cloaked)
				{
					results[f] = null;
				}
			}
			catch (Exception ex)
			{
				throw ex;
			}

			return results;
		}

		public Type GetPlotPreviewProvider(Page page)
		{
			return typeof(DefaultPlotPreviewProvider);
		}

		/// <summary>
		/// Starts AutoCAD lazily. Preferences and dialog variables are fixed before any plot, so
		/// opening or plotting does not stop on prompts.
		/// </summary>
		private IAcadApplication App
		{
			get
			{
				if (m_acadApp != null)
					return m_acadApp;

				// Because GetVariables runs only here, the recorded values are those of the
				// freshly started instance.
				m_acadAppClass = new AcadApplicationClass();
				m_acadApp = m_acadAppClass.Application;
				m_acadApp.Visible = false;
				m_acadApp.Preferences.System.ShowWarningMessages = false;
				m_acadApp.Preferences.System.EnableStartupDialog = false;
				m_acadApp.Preferences.Display.LayoutShowPlotSetup = false;
				m_acadApp.Preferences.Display.LayoutCreateViewport = false;
				m_acadApp.Preferences.OpenSave.ShowProxyDialogBox = false;
				m_acadApp.Preferences.OpenSave.FullCRCValidation = true;
				m_acadApp.Preferences.Files.AltFontFile = "simplex.shx";
				GetVariables();
				SetVariables();

				return m_acadApp;
			}
		}

		private AcadLayout GetLayout(AcadDocument doc, String name)
		{
			foreach (AcadLayout layout in doc.Layouts)
			{
				if (layout.Name == name)
					return layout;
			}
			return null;
		}

		/// <summary>
		/// Record the original values of the system variables, so they can be restored later.
		/// </summary>
		private void GetVariables()
		{
			// Add throws on a duplicate key. This is safe only because App calls this once per
			// instance.
			m_systemVariable.Add(CMDDIA, m_acadApp.ActiveDocument.GetVariable(CMDDIA));
			m_systemVariable.Add(EXPERT, m_acadApp.ActiveDocument.GetVariable(EXPERT));
			m_systemVariable.Add(FILEDIA, m_acadApp.ActiveDocument.GetVariable(FILEDIA));
			m_systemVariable.Add(SSLOCATE, m_acadApp.ActiveDocument.GetVariable(SSLOCATE));
			m_systemVariable.Add(PROXYNOTICE,
				m_acadApp.ActiveDocument.GetVariable(PROXYNOTICE));
			m_systemVariable.Add(BACKGROUNDPLOT,
				m_acadApp.ActiveDocument.GetVariable(BACKGROUNDPLOT));
			m_systemVariable.Add(PROXYWEBSEARCH,
				m_acadApp.ActiveDocument.GetVariable(PROXYWEBSEARCH));
		}

		/// <summary>
		/// Explictly close all dialogs and alerts, so the plotting would not be interrupted in the middle.
		/// Background plotting is turned off as well.
		/// </summary>
		private void SetVariables()
		{
			m_acadApp.ActiveDocument.SetVariable(CMDDIA, 0);
			m_acadApp.ActiveDocument.SetVariable(FILEDIA, 0);
			m_acadApp.ActiveDocument.SetVariable(SSLOCATE, 0);
			m_acadApp.ActiveDocument.SetVariable(PROXYNOTICE, 0);
			m_acadApp.ActiveDocument.SetVariable(PROXYWEBSEARCH, 0);
			// The only variable set to a non-zero value. The others are set to 0.
			m_acadApp.ActiveDocument.SetVariable(EXPERT, 5);
			m_acadApp.ActiveDocument.SetVariable(BACKGROUNDPLOT, 0);
		}

		/// <summary>
		/// Change the system variables as the original environment.
		/// </summary>
		private void RollbackVariables()
		{
			m_acadApp.ActiveDocument.SetVariable(CMDDIA,
				m_systemVariable[CMDDIA]);
			m_acadApp.ActiveDocument.SetVariable(FILEDIA,
				m_systemVariable[FILEDIA]);
			m_acadApp.ActiveDocument.SetVariable(SSLOCATE,
				m_systemVariable[SSLOCATE]);
			m_acadApp.ActiveDocument.SetVariable(PROXYNOTICE,
				m_systemVariable[PROXYNOTICE]);
			m_acadApp.ActiveDocument.SetVariable(PROXYWEBSEARCH,
				m_systemVariable[PROXYWEBSEARCH]);
			m_acadApp.ActiveDocument.SetVariable(EXPERT, m_systemVariable[EXPERT]);
			m_acadApp.ActiveDocument.SetVariable(BACKGROUNDPLOT,
				m_systemVariable[BACKGROUNDPLOT]);
		}
	}
}
