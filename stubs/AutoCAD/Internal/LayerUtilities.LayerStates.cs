// Stands in for the CAD host's layer-state dialogs (LayerUtilities, part 003 only): save the layers' settings under a name, restore or delete them.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.Internal
{
	public static partial class LayerUtilities
	{
		// Asks for a name and saves every layer's settings under it in the active drawing.
		public static void ShowLayerStateSaveDialog()
		{
			Database db = Application.DocumentManager.MdiActiveDocument.Database;
			// The form asks only for a name; the host's New Layer State to Save dialog also takes
			// a description.
			using (LayerStateForm f = new LayerStateForm("New Layer State to Save", null))
			{
				if (Application.ShowModalDialog(f) != DialogResult.OK || f.StateName.Length == 0) return;
				db.LayerStates[f.StateName] = LayerState.Capture(db);
			}
		}

		// Lists the saved states: Restore puts one back on the layers, Delete removes it.
		public static void ShowLayerStateManagerDialog()
		{
			Database db = Application.DocumentManager.MdiActiveDocument.Database;
			// Here a saved state can only be restored or deleted, whereas the host's manager also
			// creates, edits, renames, imports and exports layer states.
			using (LayerStateForm f = new LayerStateForm("Layer States Manager", db.LayerStates))
			{
				Application.ShowModalDialog(f);
			}
		}
	}

	// Each layer's settings, by layer id.
	sealed class LayerState
	{
		sealed class Settings
		{
			public bool Off, Frozen, Locked, Plottable, NewVpFrozen;
			public Colors.Color Color;
			public LineWeight LineWeight;
			public ObjectId Linetype;
			public string PlotStyle, Description;
		}

		readonly Dictionary<ObjectId, Settings> layers = new Dictionary<ObjectId, Settings>();

		internal static LayerState Capture(Database db)
		{
			LayerState s = new LayerState();
			foreach (ObjectId id in (LayerTable)db.LayerTableId.Target)
			{
				LayerTableRecord l = (LayerTableRecord)id.Target;
				s.layers[id] = new Settings { Off = l.IsOff, Frozen = l.IsFrozen, Locked = l.IsLocked, Plottable = l.IsPlottable,
					NewVpFrozen = l.ViewportVisibilityDefault, Color = l.Color, LineWeight = l.LineWeight, Linetype = l.LinetypeObjectId,
					PlotStyle = l.PlotStyleName, Description = l.Description };
			}
			return s;
		}

		// Layers made since the state was saved keep their settings; the current layer is not frozen.
		internal void Restore(Database db)
		{
			foreach (KeyValuePair<ObjectId, Settings> e in layers)
			{
				LayerTableRecord l = e.Key.Target as LayerTableRecord;
				if (l == null || l.IsErased) continue;
				Settings s = e.Value;
				// All saved settings are put back, whereas the host lets the user pick which layer
				// properties a state restores.
				l.IsOff = s.Off; l.IsLocked = s.Locked; l.IsPlottable = s.Plottable; l.ViewportVisibilityDefault = s.NewVpFrozen;
				l.IsFrozen = s.Frozen && db.Clayer != e.Key;
				l.Color = s.Color; l.LineWeight = s.LineWeight; l.LinetypeObjectId = s.Linetype; l.PlotStyleName = s.PlotStyle; l.Description = s.Description;
			}
		}
	}

	// The save dialog (a name box) or the manager (a list with Restore and Delete).
	sealed class LayerStateForm : Form
	{
		readonly TextBox name;
		readonly ListBox list;

		public LayerStateForm(string title, Dictionary<string, LayerState> states)
		{
			Text = title;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MinimizeBox = MaximizeBox = false;
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Button close = new Button { DialogResult = DialogResult.Cancel, Width = 75 };
			if (states == null)
			{
				ClientSize = new Size(300, 80);
				name = new TextBox { Name = "name", Location = new Point(10, 12), Width = 280 };
				Button ok = new Button { Name = "ok", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(130, 45), Width = 75 };
				close.Text = "Cancel";
				close.Location = new Point(215, 45);
				Controls.AddRange(new Control[] { name, ok, close });
				AcceptButton = ok;
			}
			else
			{
				ClientSize = new Size(300, 220);
				list = new ListBox { Name = "list", Location = new Point(10, 10), Size = new Size(195, 200), Sorted = true };
				foreach (string key in states.Keys) list.Items.Add(key);
				Button restore = new Button { Name = "restore", Text = "Restore", Location = new Point(215, 10), Width = 75 };
				Button delete = new Button { Name = "delete", Text = "Delete", Location = new Point(215, 40), Width = 75 };
				restore.Click += (s, e) =>
				{
					if (list.SelectedItem == null) return;
					states[(string)list.SelectedItem].Restore(Application.DocumentManager.MdiActiveDocument.Database);
					DialogResult = DialogResult.OK;
				};
				delete.Click += (s, e) =>
				{
					if (list.SelectedItem == null) return;
					states.Remove((string)list.SelectedItem);
					list.Items.Remove(list.SelectedItem);
				};
				close.Text = "Close";
				close.Location = new Point(215, 185);
				Controls.AddRange(new Control[] { list, restore, delete, close });
			}
			CancelButton = close;
		}

		public string StateName { get { return name.Text.Trim(); } }
	}
}
