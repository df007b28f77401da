// Stand-in only (no host counterpart): the console the stand-in's editor reads its answers from and writes to.
using System;
using System.IO;

namespace Autodesk.AutoCAD.StandIn
{
	public static class HostConsole
	{
		public static TextReader In { get; set; } = Console.In;
		public static TextWriter Out { get; set; } = Console.Out;
		// Shows each answer after its prompt, as a typed answer would be seen (for piped input).
		public static bool Echo { get; set; } = Console.IsInputRedirected;
		// What answers a prompt like the Esc key does.
		public const string CancelToken = "^C";

		public static void Write(string text) { Out.Write(text); Out.Flush(); }

		// Null when the input has ended or the cancel token was typed.
		public static string ReadAnswer()
		{
			string line = In.ReadLine();
			if (line != null && Echo) Out.WriteLine(line);
			Out.Flush();
			if (line == null || line.Trim() == CancelToken) return null;
			return line;
		}
	}
}

namespace Autodesk.AutoCAD.StandIn
{
	using Autodesk.AutoCAD.ApplicationServices;
	using Autodesk.AutoCAD.DatabaseServices;

	public static class HostSession
	{
		// Replaces the active drawing by a new empty one; a file name makes it a titled drawing.
		public static Document NewDrawing(string fileName)
		{
			Database db = new Database(true, false);
			db.Filename = fileName ?? "";
			Document doc = new Document(db, string.IsNullOrEmpty(fileName) ? "Drawing1.dwg" : fileName);
			Application.DocumentManager.Replace(doc);
			return doc;
		}
	}
}
