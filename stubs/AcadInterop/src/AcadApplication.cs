// Stands in for the CAD host's COM library (Autodesk.AutoCAD.Interop): the application, its documents, layouts and plotting, over the AutoCAD stand-in's drawing files.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Interop.Common;

namespace Autodesk.AutoCAD.Interop
{
	public enum AcWindowState
	{
		acNorm = 1,
		acMin = 2,
		acMax = 3
	}

	public interface IAcadApplication
	{
		bool Visible { get; set; }
		AcWindowState WindowState { get; set; }
		AcadPreferences Preferences { get; }
		AcadDocuments Documents { get; }
		AcadDocument ActiveDocument { get; }
		void Quit();
	}

	public interface AcadApplication : IAcadApplication
	{
	}

	/// <summary>
	/// The host application. Plots go to the folder named by the ACAD_PLOT_DIR environment
	/// variable (the temp folder's "AcadPlots" by default), one text file per plotted layout.
	/// </summary>
	public class AcadApplicationClass : AcadApplication
	{
		private readonly AcadDocuments m_documents;

		public AcadApplicationClass()
		{
			Preferences = new AcadPreferences();
			m_documents = new AcadDocuments(this);
			WindowState = AcWindowState.acNorm;
			// A new host starts with a blank drawing open.
			m_documents.Add("acad.dwt");
		}

		public AcadApplication Application
		{
			get { return this; }
		}

		public bool Visible { get; set; }
		public AcWindowState WindowState { get; set; }
		public AcadPreferences Preferences { get; private set; }

		public AcadDocuments Documents
		{
			get { return m_documents; }
		}

		public AcadDocument ActiveDocument
		{
			get { return m_documents.Active; }
		}

		public bool HasQuit { get; private set; }

		public void Quit()
		{
			m_documents.Close();
			HasQuit = true;
		}

		public static string PlotDirectory
		{
			get
			{
				string dir = Environment.GetEnvironmentVariable("ACAD_PLOT_DIR");
				return string.IsNullOrEmpty(dir) ? Path.Combine(Path.GetTempPath(), "AcadPlots") : dir;
			}
		}
	}

	public class AcadPreferences
	{
		public AcadPreferences()
		{
			System = new AcadPreferencesSystem();
			Display = new AcadPreferencesDisplay();
			OpenSave = new AcadPreferencesOpenSave();
			Files = new AcadPreferencesFiles();
		}

		public AcadPreferencesSystem System { get; private set; }
		public AcadPreferencesDisplay Display { get; private set; }
		public AcadPreferencesOpenSave OpenSave { get; private set; }
		public AcadPreferencesFiles Files { get; private set; }
	}

	public class AcadPreferencesSystem
	{
		public bool ShowWarningMessages { get; set; } = true;
		public bool EnableStartupDialog { get; set; } = true;
	}

	public class AcadPreferencesDisplay
	{
		public bool LayoutShowPlotSetup { get; set; } = true;
		public bool LayoutCreateViewport { get; set; } = true;
	}

	public class AcadPreferencesOpenSave
	{
		public bool ShowProxyDialogBox { get; set; } = true;
		public bool FullCRCValidation { get; set; }
	}

	public class AcadPreferencesFiles
	{
		public string AltFontFile { get; set; } = "simplex.shx";
	}

	/// <summary>The open drawings; the last opened is the active one.</summary>
	public class AcadDocuments : IEnumerable
	{
		private readonly List<AcadDocument> m_documents = new List<AcadDocument>();
		private readonly AcadApplicationClass m_application;

		internal AcadDocuments(AcadApplicationClass application)
		{
			m_application = application;
		}

		internal AcadDocument Active
		{
			get { return m_documents.Count == 0 ? null : m_documents[m_documents.Count - 1]; }
		}

		public int Count
		{
			get { return m_documents.Count; }
		}

		/// <summary>A new drawing from a template name (the stand-in's default drawing).</summary>
		public AcadDocument Add(object template)
		{
			AcadDocument document = new AcadDocument(this, new Database(true, true), null, false);
			m_documents.Add(document);
			return document;
		}

		/// <summary>Opens a drawing file; a file the host can't read throws.</summary>
		public AcadDocument Open(string name, object readOnly, object password)
		{
			Database database = new Database(false, true);
			database.ReadDwgFile(name, FileShare.Read, true, password as string);
			AcadDocument document = new AcadDocument(this, database, name, readOnly is bool && (bool)readOnly);
			m_documents.Add(document);
			return document;
		}

		/// <summary>Closes every open drawing.</summary>
		public void Close()
		{
			m_documents.Clear();
		}

		internal void Remove(AcadDocument document)
		{
			m_documents.Remove(document);
		}

		public IEnumerator GetEnumerator()
		{
			return m_documents.GetEnumerator();
		}
	}

	public class AcadDocument
	{
		private readonly AcadDocuments m_owner;
		private readonly Dictionary<string, object> m_variables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		private readonly List<AcadLayout> m_layouts = new List<AcadLayout>();

		internal AcadDocument(AcadDocuments owner, Database database, string fullName, bool readOnly)
		{
			m_owner = owner;
			Database = database;
			FullName = fullName;
			ReadOnly = readOnly;
			foreach (string name in new[] { "CMDDIA", "FILEDIA", "SSLOCATE", "PROXYNOTICE", "PROXYWEBSEARCH", "BACKGROUNDPLOT" })
				m_variables[name] = (short)1;
			m_variables["EXPERT"] = (short)0;
			using (Transaction tr = database.TransactionManager.StartTransaction())
			{
				foreach (DBDictionaryEntry entry in (DBDictionary)tr.GetObject(database.LayoutDictionaryId, OpenMode.ForRead))
					m_layouts.Add(new AcadLayout((Layout)tr.GetObject(entry.Value, OpenMode.ForRead)));
			}
			Plot = new AcadPlot(this);
		}

		public Database Database { get; private set; }
		public string FullName { get; private set; }
		public bool ReadOnly { get; private set; }
		public AcadPlot Plot { get; private set; }

		public IEnumerable Layouts
		{
			get { return m_layouts; }
		}

		public object GetVariable(string name)
		{
			object value;
			return m_variables.TryGetValue(name, out value) ? value : null;
		}

		public void SetVariable(string name, object value)
		{
			m_variables[name] = value;
		}

		public void Close(object saveChanges, object fileName)
		{
			// Both arguments are ignored, and the drawing is only dropped from the list. In
			// AutoCAD, Close can first save the drawing, to fileName if one is given.
			m_owner.Remove(this);
		}

		internal AcadLayout FindLayout(string name)
		{
			return m_layouts.Find(delegate(AcadLayout layout) { return string.Equals(layout.Name, name, StringComparison.OrdinalIgnoreCase); });
		}
	}

	/// <summary>A layout's plot settings, starting from the drawing's.</summary>
	public class AcadLayout
	{
		private readonly Layout m_layout;

		internal AcadLayout(Layout layout)
		{
			m_layout = layout;
			Name = layout.LayoutName;
			ConfigName = layout.PlotConfigurationName;
			PlotRotation = (AcPlotRotation)(int)layout.PlotRotation;
			// The scale always starts at scale to fit here. In AutoCAD, a layout reports the
			// standard scale stored with it.
			StandardScale = AcPlotScale.acScaleToFit;
		}

		public string Name { get; private set; }
		public string ConfigName { get; set; }
		public string CanonicalMediaName { get; set; }
		public AcPlotRotation PlotRotation { get; set; }
		public AcPlotType PlotType { get; set; }
		public bool CenterPlot { get; set; }
		public bool UseStandardScale { get; set; }
		public AcPlotScale StandardScale { get; set; }
		public string StyleSheet { get; set; }
		public bool PlotWithPlotStyles { get; set; }

		/// <summary>The paper's width and height in millimetres.</summary>
		public void GetPaperSize(out double width, out double height)
		{
			double factor = m_layout.PlotPaperUnits == PlotPaperUnit.Inches ? 25.4 : 1.0;
			width = m_layout.PlotPaperSize.X * factor;
			height = m_layout.PlotPaperSize.Y * factor;
		}

		public object GetPlotStyleTableNames()
		{
			// This stub returns a fixed list. AutoCAD lists the plot style tables it finds in its
			// plot style folders.
			return new string[] { "acad.ctb", "Grayscale.ctb", "monochrome.ctb" };
		}
	}

	/// <summary>Plots layouts of a drawing to their devices (a text file per layout in the plot folder).</summary>
	public class AcadPlot
	{
		private readonly AcadDocument m_document;
		private string[] m_layouts;

		internal AcadPlot(AcadDocument document)
		{
			m_document = document;
			NumberOfCopies = 1;
		}

		public int NumberOfCopies { get; set; }

		public void SetLayoutsToPlot(object layouts)
		{
			m_layouts = (string[])layouts;
		}

		public bool PlotToDevice(object plotConfig)
		{
			Directory.CreateDirectory(AcadApplicationClass.PlotDirectory);
			foreach (string name in m_layouts ?? new string[0])
			{
				AcadLayout layout = m_document.FindLayout(name);
				if (layout == null)
					return false;
				string baseName = Path.GetFileNameWithoutExtension(m_document.FullName ?? "Drawing1");
				string file = Path.Combine(AcadApplicationClass.PlotDirectory, baseName + "-" + name + ".plt");
				File.WriteAllText(file, string.Format(
					"drawing={0}\nlayout={1}\ndevice={2}\nmedia={3}\nrotation={4}\nscale={5}\nstyle={6}\ncopies={7}\n",
					m_document.FullName, name, layout.ConfigName, layout.CanonicalMediaName, layout.PlotRotation,
					layout.UseStandardScale ? layout.StandardScale.ToString() : "custom", layout.StyleSheet, NumberOfCopies));
			}
			return true;
		}
	}
}

namespace Autodesk.AutoCAD.Interop.Common
{
	public enum AcPlotRotation
	{
		ac0degrees = 0,
		ac90degrees = 1,
		ac180degrees = 2,
		ac270degrees = 3
	}

	public enum AcPlotType
	{
		acDisplay = 0,
		acExtents = 1,
		acLimits = 2,
		acView = 3,
		acWindow = 4,
		acLayout = 5
	}

	public enum AcPlotScale
	{
		acScaleToFit = 0,
		ac1_128in_1ft = 1,
		ac1_1 = 16,
		ac1_2 = 17,
		ac1_4 = 18,
		ac1_8 = 19,
		ac1_10 = 20,
		ac1_16 = 21,
		ac1_20 = 22,
		ac1_30 = 23,
		ac1_40 = 24,
		ac1_50 = 25,
		ac1_100 = 26,
		ac2_1 = 27,
		ac4_1 = 28,
		ac8_1 = 29,
		ac10_1 = 30,
		ac100_1 = 31
	}
}
