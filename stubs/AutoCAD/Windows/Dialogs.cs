// Stands in for the CAD host's Autodesk.AutoCAD.Windows pickers (colour, linetype, lineweight, plot style, file) as plain forms.
using System;
using System.Drawing;
using System.Windows.Forms;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Windows
{
	// A list to choose from, or a box to type in, with OK and Cancel.
	sealed class PickerForm : Form
	{
		readonly ListBox list;
		readonly TextBox box;

		public PickerForm(string title, object[] choices, object current)
		{
			Text = title;
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MinimizeBox = MaximizeBox = false;
			ClientSize = new Size(280, choices == null ? 90 : 260);
			Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(110, ClientSize.Height - 34), Width = 75 };
			Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(195, ClientSize.Height - 34), Width = 75 };
			if (choices == null)
			{
				box = new TextBox { Location = new Point(10, 12), Width = 260, Text = current == null ? "" : current.ToString() };
				Controls.Add(box);
			}
			else
			{
				list = new ListBox { Location = new Point(10, 10), Size = new Size(260, ClientSize.Height - 54) };
				list.Items.AddRange(choices);
				list.SelectedItem = current;
				list.DoubleClick += (s, e) => { DialogResult = DialogResult.OK; };
				Controls.Add(list);
			}
			Controls.Add(ok);
			Controls.Add(cancel);
			AcceptButton = ok;
			CancelButton = cancel;
		}

		public object Choice { get { return list != null ? list.SelectedItem : box.Text; } }
	}

	public partial class ColorDialog
	{
		[Flags]
		public enum ColorTabs
		{
			ACITab = 1,
			TrueColorTab = 2,
			ColorBookTab = 4,
		}

		public ColorDialog() { Color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7); }
		public Colors.Color Color { get; set; }
		public bool IncludeByBlockByLayer { get; set; }
		/// <summary>
		/// The tabs are ignored in this stub, so the colour is always typed into one box; the
		/// host's dialog shows only the tabs that were asked for.
		/// </summary>
		public void SetDialogTabs(ColorTabs tabs) { }

		// The colour is typed: an index 1..255, "r,g,b", or BYLAYER/BYBLOCK where allowed.
		public DialogResult ShowDialog()
		{
			using (PickerForm f = new PickerForm("Select Color", null, Color))
			{
				while (true)
				{
					DialogResult r = Application.ShowModalDialog(f);
					if (r != DialogResult.OK) return r;
					try
					{
						Colors.Color c = (Colors.Color)System.ComponentModel.TypeDescriptor.GetConverter(typeof(Colors.Color)).ConvertFromInvariantString((string)f.Choice);
						if (!IncludeByBlockByLayer && (c.IsByLayer || c.IsByBlock)) throw new FormatException();
						Color = c;
						return r;
					}
					catch (System.Exception) { MessageBox.Show(f, "Invalid color.", f.Text); }
				}
			}
		}
	}

	public partial class LineWeightDialog
	{
		public LineWeightDialog() { LineWeight = LineWeight.ByLineWeightDefault; }
		public LineWeight LineWeight { get; set; }
		public bool IncludeByBlockByLayer { get; set; }

		public DialogResult ShowDialog()
		{
			System.Collections.Generic.List<object> values = new System.Collections.Generic.List<object>();
			foreach (LineWeight w in Enum.GetValues(typeof(LineWeight)))
				if (IncludeByBlockByLayer || (w != LineWeight.ByLayer && w != LineWeight.ByBlock)) values.Add(w);
			using (PickerForm f = new PickerForm("Lineweight", values.ToArray(), LineWeight))
			{
				DialogResult r = Application.ShowModalDialog(f);
				if (r == DialogResult.OK && f.Choice != null) LineWeight = (LineWeight)f.Choice;
				return r;
			}
		}
	}

	public partial class LinetypeDialog
	{
		public LinetypeDialog() { }
		public ObjectId Linetype { get; set; }
		public bool IncludeByBlockByLayer { get; set; }

		// The linetypes of the active drawing.
		public DialogResult ShowDialog()
		{
			Database db = Application.DocumentManager.MdiActiveDocument.Database;
			System.Collections.Generic.List<object> names = new System.Collections.Generic.List<object>();
			string current = null;
			LinetypeTable table = (LinetypeTable)db.LinetypeTableId.Target;
			foreach (ObjectId id in table)
			{
				LinetypeTableRecord r = (LinetypeTableRecord)id.Target;
				if (!IncludeByBlockByLayer && (r.Name == "ByBlock" || r.Name == "ByLayer")) continue;
				names.Add(r.Name);
				if (id == Linetype) current = r.Name;
			}
			using (PickerForm f = new PickerForm("Select Linetype", names.ToArray(), current))
			{
				DialogResult r = Application.ShowModalDialog(f);
				if (r == DialogResult.OK && f.Choice != null) Linetype = table.IdByName((string)f.Choice);
				return r;
			}
		}
	}

	public partial class PlotStyleDialog
	{
		public PlotStyleDialog() { PlotStyle = "Normal"; }
		public string PlotStyle { get; set; }
		public bool IncludeByBlockByLayer { get; set; }

		public DialogResult ShowDialog()
		{
			// The plot style is typed in a box here, while the host's dialog lists the styles of
			// the drawing's plot style table.
			using (PickerForm f = new PickerForm("Select Plot Style", null, PlotStyle))
			{
				DialogResult r = Application.ShowModalDialog(f);
				if (r == DialogResult.OK && ((string)f.Choice).Trim().Length > 0) PlotStyle = ((string)f.Choice).Trim();
				return r;
			}
		}
	}

	// The host's file dialog: the toolkit's own open-file dialog.
	public partial class OpenFileDialog
	{
		readonly string title, defaultName, extension;

		/// <summary>
		/// The dialog name and the flags are ignored in this stub, so flags such as AllowMultiple
		/// or DefaultIsFolder change nothing; in the host they shape the dialog.
		/// </summary>
		public OpenFileDialog(string title, string defaultName, string extension, string dialogName, OpenFileDialogFlags flags)
		{
			this.title = title; this.defaultName = defaultName; this.extension = extension;
		}

		public string Filename { get; private set; } = "";

		public DialogResult ShowDialog()
		{
			using (System.Windows.Forms.OpenFileDialog d = new System.Windows.Forms.OpenFileDialog())
			{
				d.Title = title;
				d.FileName = defaultName ?? "";
				// Only the first of the ';'-separated extensions becomes a filter here, while the
				// host's dialog offers each of them.
				string ext = (extension ?? "").Split(';')[0].Trim();
				d.Filter = ext.Length > 0 ? "*." + ext + "|*." + ext + "|*.*|*.*" : "*.*|*.*";
				DialogResult r = d.ShowDialog();
				if (r == DialogResult.OK) Filename = d.FileName;
				return r;
			}
		}

		[Flags]
		public enum OpenFileDialogFlags
		{
			None = 0,
			DefaultIsFolder = 0x8,
			ForceDefaultFolder = 0x10,
			AllowAnyExtension = 0x4,
			AllowMultiple = 0x20,
			NoUrls = 0x40,
			SearchPath = 0x2000,
		}
	}
}
