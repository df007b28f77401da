// Stands in for the CAD host's own commands, the few the plug-ins' tries need: layers, points, variables, pick-first set, listings, the publish service's block-template call.
using System;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.StandIn;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using AcPublishServices = Autodesk.AutoCAD.ApplicationServices.AcPublishServices;

namespace AutoCADHost
{
	static class BuiltIns
	{
		static Database Db { get { return Application.DocumentManager.MdiActiveDocument.Database; } }
		static Editor Ed { get { return Application.DocumentManager.MdiActiveDocument.Editor; } }

		public static void LayerNew()
		{
			PromptStringOptions o = new PromptStringOptions("\nNew layer name: ");
			o.AllowSpaces = true;
			PromptResult r = Ed.GetString(o);
			if (r.Status != PromptStatus.OK || r.StringResult.Length == 0) return;
			using (Transaction t = Db.TransactionManager.StartTransaction())
			{
				LayerTable layers = (LayerTable)t.GetObject(Db.LayerTableId, OpenMode.ForWrite);
				LayerTableRecord layer = new LayerTableRecord();
				layer.Name = r.StringResult;
				layer.LinetypeObjectId = ((LinetypeTable)t.GetObject(Db.LinetypeTableId, OpenMode.ForRead))["Continuous"];
				layers.Add(layer);
				t.AddNewlyCreatedDBObject(layer, true);
				t.Commit();
			}
			Ed.WriteMessage("Layer \"{0}\" created.", r.StringResult);
		}

		public static void LayerSet()
		{
			PromptResult name = Ed.GetString(new PromptStringOptions("\nLayer name: ") { AllowSpaces = true });
			if (name.Status != PromptStatus.OK || name.StringResult.Length == 0) return;
			PromptKeywordOptions o = new PromptKeywordOptions("\nSet layer [On/Off/Freeze/Thaw/Lock/Unlock]: ", "On Off Freeze Thaw Lock Unlock");
			PromptResult state = Ed.GetKeywords(o);
			if (state.Status != PromptStatus.OK) return;
			using (Transaction t = Db.TransactionManager.StartTransaction())
			{
				LayerTable layers = (LayerTable)t.GetObject(Db.LayerTableId, OpenMode.ForRead);
				LayerTableRecord l = (LayerTableRecord)t.GetObject(layers[name.StringResult], OpenMode.ForWrite);
				switch (state.StringResult)
				{
					case "On": l.IsOff = false; break;
					case "Off": l.IsOff = true; break;
					case "Freeze":
						if (l.ObjectId == Db.Clayer) { Ed.WriteMessage("Cannot freeze the current layer."); return; }
						l.IsFrozen = true; break;
					case "Thaw": l.IsFrozen = false; break;
					case "Lock": l.IsLocked = true; break;
					case "Unlock": l.IsLocked = false; break;
				}
				t.Commit();
			}
		}

		public static void Point()
		{
			PromptPointResult r = Ed.GetPoint("\nSpecify a point: ");
			if (r.Status != PromptStatus.OK) return;
			ObjectId id;
			using (Transaction t = Db.TransactionManager.StartTransaction())
			{
				BlockTableRecord space = (BlockTableRecord)t.GetObject(Db.CurrentSpaceId, OpenMode.ForWrite);
				DBPoint p = new DBPoint(r.Value);
				id = space.AppendEntity(p);
				t.AddNewlyCreatedDBObject(p, true);
				t.Commit();
			}
			Ed.WriteMessage("Point {0} created on layer \"{1}\".", id, Application.GetSystemVariable("CLAYER"));
		}

		public static void SetVar()
		{
			PromptResult name = Ed.GetString("\nVariable name: ");
			if (name.Status != PromptStatus.OK || name.StringResult.Length == 0) return;
			PromptStringOptions o = new PromptStringOptions(string.Format("\nNew value for {0} <{1}>: ", name.StringResult.ToUpperInvariant(), Application.GetSystemVariable(name.StringResult)));
			o.AllowSpaces = true;
			PromptResult value = Ed.GetString(o);
			if (value.Status != PromptStatus.OK || value.StringResult.Length == 0) return;
			Application.SetSystemVariable(name.StringResult, value.StringResult);
		}

		public static void Select()
		{
			PromptSelectionResult r = Ed.GetSelection();
			Ed.SetImpliedSelection(r.Status == PromptStatus.OK ? r.Value.GetObjectIds() : null);
		}

		/// <summary>
		/// Unlike the host's LIST command, which asks for objects to list, this lists every entity
		/// of the current space without a prompt.
		/// </summary>
		public static void List()
		{
			using (Transaction t = Db.TransactionManager.StartTransaction())
			{
				BlockTableRecord space = (BlockTableRecord)t.GetObject(Db.CurrentSpaceId, OpenMode.ForRead);
				foreach (ObjectId id in space)
				{
					Entity e = (Entity)t.GetObject(id, OpenMode.ForRead);
					string line = string.Format(CultureInfo.InvariantCulture, "\n{0} {1} layer={2}", id, e.GetType().Name, e.Layer);
					DBPoint p = e as DBPoint;
					if (p != null) line += " at=" + p.Position;
					UnderlayReference u = e as UnderlayReference;
					if (u != null)
					{
						UnderlayDefinition d = (UnderlayDefinition)t.GetObject(u.DefinitionId, OpenMode.ForRead);
						DBDictionary dict = (DBDictionary)t.GetObject(d.OwnerId, OpenMode.ForRead);
						string key = dict.Cast<DBDictionaryEntry>().Where(x => x.Value == d.ObjectId).Select(x => x.Key).FirstOrDefault();
						line += string.Format(CultureInfo.InvariantCulture, " definition={0} file={1} item={2} at={3} scale={4} rotation={5:0.####} fade={6} contrast={7} monochrome={8} clipped={9}",
							key, d.SourceFileName, d.ItemName, u.Position, u.ScaleFactors.X, u.Rotation * 180 / Math.PI, u.Fade, u.Contrast, u.Monochrome, u.IsClipped);
						if (u.IsClipped) line += " clip=" + string.Join(" ", u.GetClipBoundary().Select(b => b.ToString()).ToArray());
					}
					HostConsole.Write(line);
				}
				t.Commit();
			}
		}

		public static void Layers()
		{
			using (Transaction t = Db.TransactionManager.StartTransaction())
			{
				LayerTable layers = (LayerTable)t.GetObject(Db.LayerTableId, OpenMode.ForRead);
				// With a layout active (TILEMODE 0), freezing in its viewport too; for new viewports always.
				Viewport vp = Ed.CurrentViewportObjectId.IsNull ? null : (Viewport)t.GetObject(Ed.CurrentViewportObjectId, OpenMode.ForRead);
				ObjectIdCollection vpFrozen = vp == null ? new ObjectIdCollection() : vp.GetFrozenLayers();
				foreach (ObjectId id in layers)
				{
					LayerTableRecord l = (LayerTableRecord)t.GetObject(id, OpenMode.ForRead);
					HostConsole.Write(string.Format(CultureInfo.InvariantCulture, "\n{0}{1} {2} {3} {4} color={5}{6}{7}", id == Db.Clayer ? "*" : " ", l.Name,
						l.IsOff ? "off" : "on", l.IsFrozen ? "frozen" : "thawed", l.IsLocked ? "locked" : "unlocked", l.Color,
						vpFrozen.Contains(id) ? " vpfrozen" : "", l.ViewportVisibilityDefault ? " newvpfrozen" : ""));
				}
				t.Commit();
			}
		}

		// What the host's publishing does to make or edit a block template: it calls the dialog a
		// plug-in registered.
		public static void BlockTemplate()
		{
			PromptStringOptions o = new PromptStringOptions("\nBlock template to edit <new>: ");
			o.AllowSpaces = true;
			PromptResult r = Ed.GetString(o);
			if (r.Status != PromptStatus.OK) return;
			StringCollection drawings = new StringCollection();
			string saved;
			bool ok = AcPublishServices.InvokeBlockTemplateDialog(drawings, r.StringResult.Trim(), r.StringResult.Trim().Length > 0, out saved);
			Ed.WriteMessage("Block template dialog: {0}{1}", ok ? "OK" : "cancelled", ok ? " " + saved : "");
			foreach (string d in drawings) Ed.WriteMessage("\n  drawing: {0}", d);
		}
	}
}
