// Stands in for the CAD host's Editor: prompts answered by lines typed on the host's console.
using System;
using System.Collections.Generic;
using System.Globalization;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.StandIn;

namespace Autodesk.AutoCAD.EditorInput
{
	// Answers: objects by their handle (hex, as listed by the host), "ALL" or "L" (last made) for a
	// selection; points as "x,y[,z]"; keywords by name or a unique beginning; an empty line is Enter;
	// "^C" or the end of input is Esc.
	public sealed partial class Editor
	{
		readonly Document document;
		ObjectId[] implied = new ObjectId[0];

		internal Editor(Document document) { this.document = document; }

		public Document Document { get { return document; } }
		// The layout's viewport while TileMode is off; none in model space.
		public ObjectId CurrentViewportObjectId { get { return document.Database.TileMode ? ObjectId.Null : document.Database.LayoutViewportId; } }
		// Dialogs are used unless FILEDIA is 0.
		public bool UseCommandLineInterface { get { return (short)Application.GetSystemVariable("FILEDIA") == 0; } }

		public void WriteMessage(string message, params object[] parameter)
		{
			HostConsole.Write(parameter == null || parameter.Length == 0 ? message : string.Format(message, parameter));
		}

		// The objects picked before the command started (set by the host's SELECT).
		public PromptSelectionResult SelectImplied()
		{
			ObjectId[] ids = Array.FindAll(implied, id => id.IsValid && !id.IsErased);
			return ids.Length == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
		}

		public void SetImpliedSelection(ObjectId[] selectedObjects) { implied = selectedObjects ?? new ObjectId[0]; }

		public PromptSelectionResult GetSelection() { return GetSelection(new PromptSelectionOptions(), null); }
		public PromptSelectionResult GetSelection(PromptSelectionOptions options) { return GetSelection(options, null); }
		public PromptSelectionResult GetSelection(SelectionFilter filter) { return GetSelection(new PromptSelectionOptions(), filter); }

		public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
		{
			List<ObjectId> picked = new List<ObjectId>();
			while (true)
			{
				HostConsole.Write(options.MessageForAdding ?? options.Text());
				if (!(options.MessageForAdding ?? " ").EndsWith(" ")) HostConsole.Write(" ");
				string answer = HostConsole.ReadAnswer();
				if (answer == null) return new PromptSelectionResult(PromptStatus.Cancel, null);
				if (answer.Trim().Length == 0) break;
				Keyword k = options.Keywords.Match(answer);
				if (k != null) return new PromptSelectionResult(PromptStatus.Keyword, null);
				int found = 0, rejected = 0;
				foreach (string token in answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries))
				{
					foreach (Entity e in Pick(token))
					{
						found++;
						if (options.RejectObjectsOnLockedLayers && OnLockedLayer(e)) { rejected++; continue; }
						if (!Passes(e, filter)) { rejected++; continue; }
						if (!picked.Contains(e.ObjectId)) picked.Add(e.ObjectId);
					}
				}
				HostConsole.Write(string.Format(CultureInfo.InvariantCulture, "{0} found", found));
				if (rejected > 0) HostConsole.Write(string.Format(CultureInfo.InvariantCulture, ", {0} were filtered out", rejected));
				HostConsole.Write("\n");
				if (options.SingleOnly && picked.Count > 0) break;
			}
			if (picked.Count == 0) return new PromptSelectionResult(PromptStatus.Error, null);
			return new PromptSelectionResult(PromptStatus.OK, new SelectionSet(picked.ToArray()));
		}

		public PromptEntityResult GetEntity(string message) { return GetEntity(new PromptEntityOptions(message)); }

		public PromptEntityResult GetEntity(PromptEntityOptions options)
		{
			while (true)
			{
				HostConsole.Write(options.Text());
				string answer = HostConsole.ReadAnswer();
				if (answer == null) return new PromptEntityResult(PromptStatus.Cancel, null, ObjectId.Null);
				if (answer.Trim().Length == 0)
				{
					if (options.AllowNone) return new PromptEntityResult(PromptStatus.None, "", ObjectId.Null);
					return new PromptEntityResult(PromptStatus.Error, null, ObjectId.Null);
				}
				Keyword k = options.Keywords.Match(answer);
				if (k != null) return new PromptEntityResult(PromptStatus.Keyword, k.GlobalName, ObjectId.Null);
				List<Entity> list = Pick(answer.Trim());
				if (list.Count != 1 || answer.Trim().Equals("ALL", StringComparison.OrdinalIgnoreCase)) { HostConsole.Write("*Invalid selection*\n"); continue; }
				if (!options.AllowObjectOnLockedLayer && OnLockedLayer(list[0])) { HostConsole.Write("Object is on a locked layer.\n"); continue; }
				return new PromptEntityResult(PromptStatus.OK, null, list[0].ObjectId);
			}
		}

		public PromptResult GetString(string message) { return GetString(new PromptStringOptions(message)); }

		public PromptResult GetString(PromptStringOptions options)
		{
			string text = options.Text();
			// A default given is what Enter answers.
			if (!string.IsNullOrEmpty(options.DefaultValue)) text = text.TrimEnd() + " <" + options.DefaultValue + "> ";
			HostConsole.Write(text);
			string answer = HostConsole.ReadAnswer();
			if (answer == null) return new PromptResult(PromptStatus.Cancel, "");
			if (!options.AllowSpaces) { int space = answer.IndexOf(' '); if (space >= 0) answer = answer.Substring(0, space); }
			// The default replaces an empty answer whether or not UseDefaultValue is set, unlike
			// AutoCAD, which uses DefaultValue only when UseDefaultValue is true.
			if (answer.Length == 0 && options.DefaultValue != null) answer = options.DefaultValue;
			return new PromptResult(PromptStatus.OK, answer);
		}

		public PromptResult GetKeywords(PromptKeywordOptions options)
		{
			while (true)
			{
				string text = options.Text();
				if (!string.IsNullOrEmpty(options.Keywords.Default) && text.IndexOf('<') < 0) text = text.TrimEnd() + " <" + options.Keywords.Default + "> ";
				HostConsole.Write(text);
				string answer = HostConsole.ReadAnswer();
				if (answer == null) return new PromptResult(PromptStatus.Cancel, null);
				if (answer.Trim().Length == 0)
				{
					if (!string.IsNullOrEmpty(options.Keywords.Default)) return new PromptResult(PromptStatus.OK, options.Keywords.Default);
					if (options.AllowNone) return new PromptResult(PromptStatus.None, "");
					continue;
				}
				Keyword k = options.Keywords.Match(answer);
				if (k != null) return new PromptResult(PromptStatus.OK, k.GlobalName);
				HostConsole.Write("Invalid option keyword.\n");
			}
		}

		public PromptIntegerResult GetInteger(string message) { return GetInteger(new PromptIntegerOptions(message)); }

		public PromptIntegerResult GetInteger(PromptIntegerOptions options)
		{
			while (true)
			{
				string text = options.Text();
				if (options.UseDefaultValue) text = text.TrimEnd() + " <" + options.DefaultValue.ToString(CultureInfo.InvariantCulture) + "> ";
				HostConsole.Write(text);
				string answer = HostConsole.ReadAnswer();
				if (answer == null) return new PromptIntegerResult(PromptStatus.Cancel, null, 0);
				if (answer.Trim().Length == 0)
				{
					if (options.UseDefaultValue) return new PromptIntegerResult(PromptStatus.OK, null, options.DefaultValue);
					if (options.AllowNone) return new PromptIntegerResult(PromptStatus.None, "", 0);
					continue;
				}
				Keyword k = options.Keywords.Match(answer);
				if (k != null) return new PromptIntegerResult(PromptStatus.Keyword, k.GlobalName, 0);
				int value;
				if (!int.TryParse(answer.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, out value)) { HostConsole.Write("Requires an integer value.\n"); continue; }
				if (value < 0 && !options.AllowNegative) { HostConsole.Write("Value must be positive.\n"); continue; }
				if (value == 0 && !options.AllowZero) { HostConsole.Write("Value must not be zero.\n"); continue; }
				if (value < options.LowerLimit || value > options.UpperLimit)
				{
					HostConsole.Write(string.Format(CultureInfo.InvariantCulture, "Value must be between {0} and {1}.\n", options.LowerLimit, options.UpperLimit));
					continue;
				}
				return new PromptIntegerResult(PromptStatus.OK, null, value);
			}
		}

		public PromptPointResult GetPoint(string message) { return GetPoint(new PromptPointOptions(message)); }

		public PromptPointResult GetPoint(PromptPointOptions options)
		{
			while (true)
			{
				HostConsole.Write(options.Text());
				string answer = HostConsole.ReadAnswer();
				if (answer == null) return new PromptPointResult(PromptStatus.Cancel, null, Point3d.Origin);
				if (answer.Trim().Length == 0)
				{
					if (options.AllowNone) return new PromptPointResult(PromptStatus.None, "", Point3d.Origin);
					continue;
				}
				Keyword k = options.Keywords.Match(answer);
				if (k != null) return new PromptPointResult(PromptStatus.Keyword, k.GlobalName, Point3d.Origin);
				Point3d p;
				// Only an absolute "x,y" or "x,y,z" answer is read. The relative ("@") and polar
				// ("<") forms that AutoCAD's point prompts accept are reported as invalid. A
				// two-coordinate answer gets a Z of 0 rather than the current elevation.
				if (TryParsePoint(answer, out p)) return new PromptPointResult(PromptStatus.OK, null, p);
				HostConsole.Write("Invalid point.\n");
			}
		}

		// The name typed on the console; the host's file dialog is not shown.
		public PromptFileNameResult GetFileNameForOpen(PromptOpenFileOptions options)
		{
			HostConsole.Write(options.Text());
			string answer = HostConsole.ReadAnswer();
			if (answer == null) return new PromptFileNameResult(PromptStatus.Cancel, null);
			answer = answer.Trim().Trim('"');
			if (answer.Length == 0) return new PromptFileNameResult(PromptStatus.None, "");
			return new PromptFileNameResult(PromptStatus.OK, answer);
		}

		public PromptFileNameResult GetFileNameForOpen(string message) { return GetFileNameForOpen(new PromptOpenFileOptions(message)); }

		// Each answer is sampled once and the entity updated with it.
		public PromptResult Drag(Jig jig)
		{
			JigPrompts prompts = new JigPrompts();
			SamplerStatus status = jig.Sample(prompts);
			PromptResult result = prompts.LastResult ?? new PromptResult(PromptStatus.Error, null);
			if (result.Status == PromptStatus.OK && status != SamplerStatus.Cancel) jig.Apply();
			return result;
		}

		internal static bool TryParsePoint(string text, out Point3d point)
		{
			point = Point3d.Origin;
			string[] parts = text.Trim().Split(',');
			if (parts.Length < 2 || parts.Length > 3) return false;
			double[] v = new double[3];
			for (int i = 0; i < parts.Length; i++)
				if (!double.TryParse(parts[i].Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out v[i])) return false;
			point = new Point3d(v[0], v[1], v[2]);
			return true;
		}

		List<Entity> Pick(string token)
		{
			List<Entity> list = new List<Entity>();
			Database db = document.Database;
			BlockTableRecord space = (BlockTableRecord)db.CurrentSpaceId.Target;
			List<Entity> all = new List<Entity>();
			foreach (ObjectId id in space) all.Add((Entity)id.Target);
			if (token.Equals("ALL", StringComparison.OrdinalIgnoreCase)) return all;
			if (token.Equals("L", StringComparison.OrdinalIgnoreCase) || token.Equals("LAST", StringComparison.OrdinalIgnoreCase))
			{
				if (all.Count > 0) list.Add(all[all.Count - 1]);
				return list;
			}
			long handle;
			if (long.TryParse(token, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out handle))
				foreach (Entity e in all) if (e.handle == handle) list.Add(e);
			return list;
		}

		static bool OnLockedLayer(Entity e)
		{
			LayerTableRecord layer = e.layerId.Target as LayerTableRecord;
			return layer != null && layer.IsLocked;
		}

		// Only the object type (DxfCode.Start) and layer name (DxfCode.LayerName) are filtered on.
		static bool Passes(Entity e, SelectionFilter filter)
		{
			if (filter == null) return true;
			// Values are compared whole and without regard to case, so wildcards and comma lists
			// such as "LINE,ARC" or "*" match nothing here, unlike AutoCAD's filters. Operator
			// groups such as "<OR" are skipped, so every listed condition must hold.
			foreach (TypedValue v in filter.Values)
			{
				if (v.TypeCode == (short)DxfCode.Start && !string.Equals(Runtime.RXObject.GetClass(e.GetType()).DxfName, (string)v.Value, StringComparison.OrdinalIgnoreCase)) return false;
				if (v.TypeCode == (short)DxfCode.LayerName && !string.Equals(e.Layer, (string)v.Value, StringComparison.OrdinalIgnoreCase)) return false;
			}
			return true;
		}
	}
}
