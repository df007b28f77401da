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
		// Dialogs shown through Application.ShowModalDialog take their answers from the console too.
		public static bool DialogsFromConsole { get; set; } = Console.IsInputRedirected;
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

		// One line of ';'-separated answers for the dialog: "control=value" fills a text box or
		// combo box (text, or #index), a list box (item text or #index) or a check box (true/false);
		// a bare name clicks the button of that name or caption. The end of input or "^C" cancels.
		// The next line is read while the dialog stays open.
		internal static void AnswerDialog(System.Windows.Forms.Form form)
		{
			Write("\n[" + form.Text + "] ");
			string line = ReadAnswer();
			if (line == null) { form.DialogResult = System.Windows.Forms.DialogResult.Cancel; return; }
			foreach (string part in line.Split(';'))
			{
				string item = part.Trim();
				if (item.Length == 0) continue;
				int eq = item.IndexOf('=');
				if (eq < 0) { Click(form, item); continue; }
				System.Windows.Forms.Control[] found = form.Controls.Find(item.Substring(0, eq).Trim(), true);
				if (found.Length == 0) { Write("No control " + item.Substring(0, eq).Trim() + ".\n"); continue; }
				try { Fill(found[0], item.Substring(eq + 1)); }
				catch (FormatException) { Write("Invalid value for " + found[0].Name + ".\n"); }
				catch (ArgumentException) { Write("Invalid value for " + found[0].Name + ".\n"); }
			}
			if (form.Visible && form.DialogResult == System.Windows.Forms.DialogResult.None)
				form.BeginInvoke((Action)(() => AnswerDialog(form)));
		}

		static void Fill(System.Windows.Forms.Control control, string value)
		{
			int index;
			bool byIndex = value.StartsWith("#") && int.TryParse(value.Substring(1), out index);
			index = byIndex ? int.Parse(value.Substring(1)) : -1;
			System.Windows.Forms.CheckBox check = control as System.Windows.Forms.CheckBox;
			System.Windows.Forms.ListControl list = control as System.Windows.Forms.ListControl;
			if (check != null) check.Checked = bool.Parse(value);
			else if (list != null && byIndex) list.SelectedIndex = index;
			else if (control is System.Windows.Forms.ListBox)
			{
				System.Windows.Forms.ListBox box = (System.Windows.Forms.ListBox)control;
				for (int i = 0; i < box.Items.Count; i++) if (box.GetItemText(box.Items[i]) == value) box.SelectedIndex = i;
			}
			else control.Text = value;
		}

		static void Click(System.Windows.Forms.Control parent, string name)
		{
			foreach (System.Windows.Forms.Control c in parent.Controls)
			{
				System.Windows.Forms.IButtonControl b = c as System.Windows.Forms.IButtonControl;
				if (b != null && (c.Name == name || c.Text.Replace("&", "") == name)) { b.PerformClick(); return; }
			}
			foreach (System.Windows.Forms.Control c in parent.Controls)
				if (c.Controls.Count > 0 && Find(c, name)) { Click(c, name); return; }
			if (parent is System.Windows.Forms.Form) Write("No button " + name + ".\n");
		}

		static bool Find(System.Windows.Forms.Control parent, string name)
		{
			foreach (System.Windows.Forms.Control c in parent.Controls)
				if ((c is System.Windows.Forms.IButtonControl && (c.Name == name || c.Text.Replace("&", "") == name)) || Find(c, name)) return true;
			return false;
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
