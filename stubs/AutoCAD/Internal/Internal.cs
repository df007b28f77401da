// Stands in for the CAD host's Autodesk.AutoCAD.Internal helpers (layer regeneration and flags, wildcard match, asserts).
using System;
using System.Diagnostics;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
	public static partial class LayerUtilities
	{
		// Nothing is drawn here, so no regeneration is ever pending.
		public static int RegenPending { get { return 0; } }
		public static void RegenLayers(ObjectId[] layerIds, int regenPending, int regenRequired) { }
		public static bool UseCurrentLayerFilter { get; set; }
		public static bool InvertLayerFilter { get; set; }
		public static bool ApplyLayerFilterToToolbar { get; set; }
		// Hundredths of a millimetre to screen pixels at 96 dpi, at least one pixel.
		public static int LineWeightToPixel(LineWeight lineWeight)
		{
			int w = (int)lineWeight;
			if (w <= 0) return 1;
			return Math.Max(1, (int)Math.Round(w / 100.0 / 25.4 * 96.0));
		}
		public static void SetLayerUsed(LayerTableRecord layer) { }
		public static void SetAllLayersUsed(LayerTable layerTable) { }
	}

	public static partial class Utils
	{
		// "*" any run, "?" one character, "#" a digit, "@" a letter, "." a non-alphanumeric,
		// "~" at the start negates, "," separates alternatives, "`" quotes the next character.
		public static bool WcMatch(string text, string pattern)
		{
			if (text == null || pattern == null) return false;
			foreach (string alternative in pattern.Split(','))
			{
				string p = alternative;
				bool negate = p.StartsWith("~") && p.Length > 1;
				if (negate) p = p.Substring(1);
				bool match = Regex.IsMatch(text, "^" + ToRegex(p) + "$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
				if (match != negate) return true;
			}
			return false;
		}

		static string ToRegex(string p)
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder();
			for (int i = 0; i < p.Length; i++)
			{
				char c = p[i];
				switch (c)
				{
					case '*': sb.Append(".*"); break;
					case '?': sb.Append('.'); break;
					case '#': sb.Append("[0-9]"); break;
					case '@': sb.Append("[A-Za-z]"); break;
					case '.': sb.Append("[^A-Za-z0-9]"); break;
					case '`': if (i + 1 < p.Length) sb.Append(Regex.Escape(p[++i].ToString())); break;
					default: sb.Append(Regex.Escape(c.ToString())); break;
				}
			}
			return sb.ToString();
		}

		// Flags of the host's own state; none is on here.
		public static bool IsFlagOn(uint flag) { return false; }

		// The console is the only screen here.
		public static void TextScr() { }
	}

	public static partial class DebugUtil
	{
		public static void Assert(bool condition) { Debug.Assert(condition); }
	}
}
