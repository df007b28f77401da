using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using AutoCADHost;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.StandIn;
using Xunit;

namespace AcLayer.Tests
{
	// Runs the host stand-in with 003 loaded: a setup script, then `layer`; while the dialogs are
	// open, each step runs on the topmost form once the UI is idle (a step names the form's type).
	// The steps reach the forms' own handlers, fields and controls by name.
	static class LayerDialog
	{
		static readonly string Plugin = typeof(Autodesk.AutoCAD.LayerManager.Commands).Assembly.Location;

		// Layers Walls, Doors and Windows; a point on Walls (so Walls is in use).
		public static readonly string Setup = "LAYERNEW\nWalls\nLAYERNEW\nDoors\nLAYERNEW\nWindows\nSETVAR\nCLAYER\nWalls\nPOINT\n1,1\nSETVAR\nCLAYER\n0\n";

		public sealed class Step
		{
			public string Form;
			public Action<Form> Act;
		}

		public static Step On(string form, Action<Form> act) { return new Step { Form = form, Act = act }; }

		// Output of the console (setup, the command, then `after`); fails when a step was not reached.
		public static string Run(string after, params Step[] steps) { return Run(Setup, after, steps); }

		public static string Run(string setup, string after, params Step[] steps) { return Run(setup, null, after, steps); }

		// prepare runs on the new drawing before the setup script.
		public static string Run(string setup, Action<Database> prepare, string after, params Step[] steps)
		{
			// Settings the dialog keeps between runs start as a new session has them.
			LayerUtilities.InvertLayerFilter = false;
			LayerUtilities.ApplyLayerFilterToToolbar = false;
			Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("SHOWLAYERUSAGE", (short)0);
			Queue<Step> queue = new Queue<Step>(steps);
			List<Exception> errors = new List<Exception>();
			// Each step runs on a tick after the one that first saw its form, so the form's own idle
			// work (status texts, menu states) has been done.
			HashSet<Form> seen = new HashSet<Form>();
			int ticks = 0;
			System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 };
			timer.Tick += (s, e) =>
			{
				// A dialog nothing answers would wait for ever: after a while everything is cancelled.
				if (++ticks > 600) { timer.Stop(); errors.Add(new TimeoutException("dialog left open; steps left: " + queue.Count)); queue.Clear(); CloseAll(); return; }
				if (queue.Count == 0) return;
				Form top = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible);
				if (top == null || top.GetType().Name != queue.Peek().Form) return;
				if (seen.Add(top)) return;
				Step step = queue.Dequeue();
				// Run from the message loop, not inside this tick: a dialog the step opens would
				// otherwise stop the timer (Mono does not nest a timer's ticks).
				top.BeginInvoke((Action)(() =>
				{
					try { step.Act(top); }
					catch (Exception x) { errors.Add(x); queue.Clear(); CloseAll(); }
				}));
			};
			TextReader oldIn = HostConsole.In;
			TextWriter oldOut = HostConsole.Out;
			bool oldEcho = HostConsole.Echo, oldDialogs = HostConsole.DialogsFromConsole;
			StringWriter output = new StringWriter();
			// An exception in an event of the forms is a failure (Mono would otherwise close every form).
			ThreadExceptionEventHandler thrown = (s, e) => { errors.Add(e.Exception); };
			Application.ThreadException += thrown;
			timer.Start();
			try
			{
				HostConsole.In = new StringReader(setup + "layer\n" + after);
				HostConsole.Out = output;
				HostConsole.Echo = true;
				HostConsole.DialogsFromConsole = false;
				HostSession.NewDrawing(null);
				if (prepare != null) prepare(Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database);
				Host host = new Host();
				host.Load(Plugin);
				host.Run(HostConsole.In);
				host.Terminate();
			}
			finally
			{
				timer.Stop();
				Application.ThreadException -= thrown;
				HostConsole.In = oldIn;
				HostConsole.Out = oldOut;
				HostConsole.Echo = oldEcho;
				HostConsole.DialogsFromConsole = oldDialogs;
			}
			if (errors.Count > 0) throw new Xunit.Sdk.XunitException(errors[0].ToString() + "\n" + output);
			Assert.True(queue.Count == 0, "steps not reached: " + queue.Count + "\n" + output);
			return output.ToString();
		}

		static void CloseAll()
		{
			foreach (Form f in Application.OpenForms.Cast<Form>().Reverse().ToList())
				f.BeginInvoke((Action)(() => f.DialogResult = DialogResult.Cancel));
		}

		const BindingFlags All = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.FlattenHierarchy;

		public static object Get(object o, string name)
		{
			for (Type t = o.GetType(); t != null; t = t.BaseType)
			{
				FieldInfo f = t.GetField(name, All);
				if (f != null) return f.GetValue(o);
				PropertyInfo p = t.GetProperty(name, All | BindingFlags.DeclaredOnly);
				if (p != null) return p.GetValue(o, null);
			}
			throw new MissingMemberException(o.GetType().Name, name);
		}

		public static object Call(object o, string name, params object[] args)
		{
			for (Type t = o.GetType(); t != null; t = t.BaseType)
				foreach (MethodInfo m in t.GetMethods(All | BindingFlags.DeclaredOnly))
					if (m.Name == name && m.GetParameters().Length == args.Length) return m.Invoke(o, args);
			throw new MissingMethodException(o.GetType().Name, name);
		}

		// A menu item's or button's click handler, with the item as sender (as a click sends it).
		public static void Click(Form form, string handler, string sender = null)
		{
			object s = sender == null ? form : Get(form, sender);
			Call(form, handler, s, EventArgs.Empty);
		}

		// A click on a button: focus moves to it (what ends an edit in the grid), then the click.
		public static void Press(Form form, string button)
		{
			Button b = (Button)Get(form, button);
			b.Focus();
			b.PerformClick();
		}

		public static DataGrid Grid(Form form, string name = "gridLayers_") { return (DataGrid)Get(form, name); }

		// The names in the grid's rows, top to bottom.
		public static string[] Rows(DataGrid grid)
		{
			CurrencyManager cm = (CurrencyManager)Get(grid, "ListManager");
			return Enumerable.Range(0, cm.Count).Select(i => (string)Get(cm.List[i], "Name")).ToArray();
		}

		public static int Row(DataGrid grid, string name) { return Array.IndexOf(Rows(grid), name); }

		public static int Column(DataGrid grid, string mappingName)
		{
			DataGridTableStyle style = (DataGridTableStyle)Get(grid, "TableStyle");
			return style.GridColumnStyles.IndexOf(style.GridColumnStyles[mappingName]);
		}

		// A left click in the middle of a cell, through the grid's own mouse handlers.
		public static void ClickCell(DataGrid grid, int row, int column, Keys modifiers = Keys.None)
		{
			Rectangle r = grid.GetCellBounds(row, column);
			MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, r.X + r.Width / 2, r.Y + r.Height / 2, 0);
			Call(grid, "OnMouseDown", e);
			Call(grid, "OnMouseUp", e);
		}

		// A left click on a column's header, through the grid's own mouse handlers (sorts by it).
		public static void ClickHeader(DataGrid grid, string mappingName)
		{
			Rectangle r = grid.GetCellBounds(0, Column(grid, mappingName));
			int x = r.X + r.Width / 2, y = r.Y - 1;
			while (y > 0 && grid.HitTest(x, y).Type != DataGrid.HitTestType.ColumnHeader) y--;
			MouseEventArgs e = new MouseEventArgs(MouseButtons.Left, 1, x, y, 0);
			Call(grid, "OnMouseDown", e);
			Call(grid, "OnMouseUp", e);
		}

		// Selects the row (its status cell), as a click there does.
		public static void Select(DataGrid grid, string layer) { ClickCell(grid, Row(grid, layer), 0); }

		// A click on the layer's name, then F2, through the grid's own handlers: starts its rename.
		public static void Rename(DataGrid grid, string layer)
		{
			ClickCell(grid, Row(grid, layer), Column(grid, "Name"));
			Call(grid, "OnKeyDown", new KeyEventArgs(Keys.F2));
		}

		// The layer as the drawing holds it.
		public static LayerTableRecord Layer(string name)
		{
			Database db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database;
			using (Transaction t = db.TransactionManager.StartTransaction())
			{
				LayerTable table = (LayerTable)t.GetObject(db.LayerTableId, OpenMode.ForRead);
				return table.Has(name) ? (LayerTableRecord)t.GetObject(table[name], OpenMode.ForRead) : null;
			}
		}

		public static DBObject Open(ObjectId id)
		{
			using (Transaction t = id.Database.TransactionManager.StartTransaction())
				return t.GetObject(id, OpenMode.ForRead);
		}

		public static void AddLinetype(Database db, string name)
		{
			using (Transaction t = db.TransactionManager.StartTransaction())
			{
				LinetypeTable table = (LinetypeTable)t.GetObject(db.LinetypeTableId, OpenMode.ForWrite);
				LinetypeTableRecord lt = new LinetypeTableRecord();
				lt.Name = name;
				table.Add(lt);
				t.AddNewlyCreatedDBObject(lt, true);
				t.Commit();
			}
		}

		// The host's picker on top: typed text or the item chosen, then OK.
		public static void Pick(Form picker, string value)
		{
			foreach (Control c in picker.Controls)
			{
				if (c is TextBox) c.Text = value;
				ListBox list = c as ListBox;
				if (list != null) list.SelectedItem = list.Items.Cast<object>().First(i => i.ToString() == value);
			}
			picker.DialogResult = DialogResult.OK;
		}

		// The text box the grid shows over a cell being renamed: the text typed, then Enter.
		public static void Type(DataGrid grid, string mappingName, string text)
		{
			DataGridTableStyle style = (DataGridTableStyle)Get(grid, "TableStyle");
			TextBox box = (TextBox)Get(style.GridColumnStyles[mappingName], "editor_");
			Assert.True(box.Visible, "no name being edited");
			box.Text = text;
			Message m = new Message();
			Call(box, "ProcessCmdKey", m, Keys.Return);
		}

		// Escape in the rename box: the rename is dropped.
		public static void Escape(DataGrid grid, string mappingName)
		{
			DataGridTableStyle style = (DataGridTableStyle)Get(grid, "TableStyle");
			Control box = (Control)Get(style.GridColumnStyles[mappingName], "editor_");
			Assert.True(box.Visible, "no name being edited");
			Call(box, "ProcessCmdKey", new Message(), Keys.Escape);
		}

		// The message box on top: its text, then it is closed with the given answer.
		public static string Answer(Form box, DialogResult result)
		{
			string text = (string)Get(box, "msgbox_text");
			box.DialogResult = result;
			return text;
		}
	}
}
