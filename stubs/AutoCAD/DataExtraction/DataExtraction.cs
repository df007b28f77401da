// Stands in for the CAD host's DataExtraction namespace (extraction templates and the drawings they read).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
	public partial interface IDxSet
	{
		void Add(object item);
	}

	public partial class DrawingsCollection : IDxSet, IEnumerable
	{
		readonly List<object> drawings = new List<object>();
		public bool CurrentDwgOnly { get; set; }
		public int Count { get { return drawings.Count; } }
		// A drawing is its path or an open Database.
		public void Add(object drawing)
		{
			if (!(drawing is string) && !(drawing is Database)) throw new ArgumentException("A drawing is a path or a Database.");
			drawings.Add(drawing);
		}
		public void Clear() { drawings.Clear(); }
		public IEnumerator GetEnumerator() { return drawings.GetEnumerator(); }
	}

	public partial class ExtractSettings
	{
		readonly DrawingsCollection drawings = new DrawingsCollection();
		public DrawingsCollection Drawings { get { return drawings; } }
	}

	// A template file here is text: a first line "DXE-TEMPLATE", then "CURRENTDWGONLY" and/or one
	// drawing path a line.
	public partial class Template
	{
		const string Header = "DXE-TEMPLATE";
		readonly ExtractSettings extractSettings = new ExtractSettings();

		public Template() { }
		public ExtractSettings ExtractSettings { get { return extractSettings; } }

		// Null for a file that is not a template.
		public static Template FromFile(string fileName)
		{
			string[] lines = File.ReadAllLines(fileName);
			if (lines.Length == 0 || lines[0].Trim() != Header) return null;
			Template t = new Template();
			for (int i = 1; i < lines.Length; i++)
			{
				string line = lines[i].Trim();
				if (line.Length == 0) continue;
				if (line == "CURRENTDWGONLY") t.extractSettings.Drawings.CurrentDwgOnly = true;
				else t.extractSettings.Drawings.Add(line);
			}
			return t;
		}

		// Open drawings are saved under their file names.
		public void Save(string fileName)
		{
			StringBuilder sb = new StringBuilder(Header + "\n");
			if (extractSettings.Drawings.CurrentDwgOnly) sb.Append("CURRENTDWGONLY\n");
			foreach (object d in extractSettings.Drawings)
			{
				Database db = d as Database;
				sb.Append(db != null ? (db.Filename.Length > 0 ? db.Filename : Application.DocumentManager.MdiActiveDocument.Name) : (string)d).Append('\n');
			}
			File.WriteAllText(fileName, sb.ToString());
		}
	}

	public partial class DrawingDataSet
	{
		public DrawingDataSet(Template template) { Template = template; }
		public Template Template { get; }
	}

	public static partial class Util
	{
		// Lower-case path of each open drawing to its database.
		public static Hashtable GetOpenDrawings()
		{
			Hashtable open = new Hashtable();
			Document doc = Application.DocumentManager.MdiActiveDocument;
			string name = doc.Database.Filename.Length > 0 ? doc.Database.Filename : doc.Name;
			open[name.ToLower()] = doc.Database;
			return open;
		}
	}
}
