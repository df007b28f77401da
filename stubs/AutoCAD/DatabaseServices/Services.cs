// Stands in for the CAD host's SymbolUtilityServices and HostApplicationServices (name rules, layer 0, product facts).
using System;
using System.IO;
using System.Text;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public static partial class SymbolUtilityServices
	{
		public static ObjectId LayerZeroId { get { return GetLayerZeroId(ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database); } }
		public static ObjectId GetLayerZeroId(Database db) { return ((LayerTable)db.LayerTableId.Target).IdByName("0"); }
		public static ObjectId GetLayerDefpointsId(Database db) { return ((LayerTable)db.LayerTableId.Target).IdByName("Defpoints"); }
		public static bool IsCompatibilityMode(Database db) { return !db.AllowExtendedNames; }

		// Each character no name may hold becomes an underscore.
		public static string RepairSymbolName(string name, bool verbose)
		{
			StringBuilder sb = new StringBuilder(name);
			for (int i = 0; i < sb.Length; i++)
				if (SymbolTableRecord.InvalidNameChars.IndexOf(sb[i]) >= 0) sb[i] = '_';
			return sb.ToString();
		}

		// Old-style names are at most 31 letters, digits, '$', '-' and '_'; extended names up to 255
		// characters without the forbidden ones; '|' only where allowed.
		public static ErrorStatus ValidateCompatibleSymbolName(string name, bool isNewName, bool allowVerticalBar, bool compatibilityMode)
		{
			if (name == null || name.Length == 0) return ErrorStatus.InvalidInput;
			if (name.Length > (compatibilityMode ? 31 : 255)) return ErrorStatus.InvalidSymTableNameLength;
			foreach (char c in name)
			{
				if (c == '|') { if (!allowVerticalBar) return ErrorStatus.InvalidInput; continue; }
				if (compatibilityMode ? !(char.IsLetterOrDigit(c) || c == '$' || c == '-' || c == '_') : SymbolTableRecord.InvalidNameChars.IndexOf(c) >= 0)
					return ErrorStatus.InvalidInput;
			}
			if (isNewName && name.Trim() != name) return ErrorStatus.InvalidInput;
			return ErrorStatus.Ok;
		}
	}

	public abstract partial class HostApplicationServices
	{
		static HostApplicationServices current;

		protected HostApplicationServices() { }

		public static HostApplicationServices Current
		{
			get { return current ?? (current = new DefaultServices()); }
			set { current = value; }
		}

		public virtual string Product { get { return "CAD host stand-in"; } }
		public virtual string RegistryProductRootKey { get { return @"Software\CadHostStandIn"; } }

		// The name as given, else beside the drawing, else in the working folder; empty when not found.
		public virtual string FindFile(string fileName, Database database, FindFileHint hint)
		{
			if (File.Exists(fileName)) return Path.GetFullPath(fileName);
			string name = Path.GetFileName(fileName);
			if (database != null && !string.IsNullOrEmpty(database.Filename))
			{
				string beside = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(database.Filename)), name);
				if (File.Exists(beside)) return beside;
			}
			string here = Path.Combine(Directory.GetCurrentDirectory(), name);
			return File.Exists(here) ? here : "";
		}

		sealed class DefaultServices : HostApplicationServices { }
	}
}
