using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.LayerTools
{
	/// <summary>
	/// Prompt and dialog helpers shared by the layer tools.
	/// </summary>
	internal class LayerToolsUtils
	{
		private LayerCommand m_command;

		public LayerToolsUtils(LayerCommand command)
		{
			m_command = command;
		}

		/// <summary>
		/// Keeps the keyword usable but leaves it out of the prompt's keyword list.
		/// </summary>
		public void hidePrompt(IEnumerator keywords, string keyword)
		{
			while (keywords.MoveNext())
			{
				Keyword kw = (Keyword)keywords.Current;
				if (kw.GlobalName == keyword)
					kw.Visible = false;
			}
		}

		/// <summary>
		/// Asks Yes/No; defaultYes == 1 makes Yes the answer to an empty reply. A cancel is No.
		/// </summary>
		public bool getUserResponse(string prompt, int defaultYes)
		{
			Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
			PromptKeywordOptions opts = new PromptKeywordOptions(prompt, "Yes No");
			opts.Keywords.Default = (defaultYes == 1) ? "Yes" : "No";
			PromptResult res = ed.GetKeywords(opts);
			return res.Status == PromptStatus.OK && res.StringResult == "Yes";
		}

		/// <summary>
		/// Lets the user pick the destination layer from the drawing's layers. The collection
		/// holds the chosen name, or nothing when the dialog was cancelled.
		/// </summary>
		public StringCollection mch_delDialog()
		{
			StringCollection names = new StringCollection();
			Database db = Application.DocumentManager.MdiActiveDocument.Database;
			using (Form dlg = new Form())
			using (ListBox list = new ListBox())
			using (Button ok = new Button())
			using (Button cancel = new Button())
			{
				dlg.Text = LocalResources.GetString("IDS_MCH_DLG_TITLE");
				list.Name = "listLayers";
				ok.Name = "btnOK";
				cancel.Name = "btnCancel";
				dlg.FormBorderStyle = FormBorderStyle.FixedDialog;
				dlg.MinimizeBox = dlg.MaximizeBox = false;
				dlg.ClientSize = new Size(280, 260);
				list.SetBounds(10, 10, 260, 206);
				ok.Text = LocalResources.GetString("IDS_OK");
				ok.DialogResult = DialogResult.OK;
				ok.SetBounds(110, 226, 75, 24);
				cancel.Text = LocalResources.GetString("IDS_CANCEL");
				cancel.DialogResult = DialogResult.Cancel;
				cancel.SetBounds(195, 226, 75, 24);
				dlg.Controls.AddRange(new Control[] { list, ok, cancel });
				dlg.AcceptButton = ok;
				dlg.CancelButton = cancel;
				list.DoubleClick += delegate { dlg.DialogResult = DialogResult.OK; };

				using (Transaction trans = db.TransactionManager.StartTransaction())
				{
					LayerTable lyrtbl = (LayerTable)trans.GetObject(db.LayerTableId, OpenMode.ForRead, false);
					foreach (ObjectId id in lyrtbl)
						list.Items.Add(((LayerTableRecord)trans.GetObject(id, OpenMode.ForRead)).Name);
					trans.Commit();
				}
				list.SelectedItem = Application.GetSystemVariable("CLAYER").ToString();

				if (Application.ShowModalDialog(dlg) == DialogResult.OK && list.SelectedItem != null)
					names.Add((string)list.SelectedItem);
			}
			return names;
		}
	}
}
