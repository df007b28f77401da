/*
 * A modal form edits a list of drawing paths shared with its caller and writes a block extraction
 * template for them. The constructor copies the caller's StringCollection into the list box, and
 * from then on Add and Remove change both in step, so an index in one names the same drawing in
 * the other. OK rebuilds the template's drawing list from that collection and saves it, and only a
 * successful save sets the returned path and closes the form.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Autodesk.AutoCAD.DataExtraction;

namespace Autodesk.AutoCAD.AcDxPublishUi
{
	/// <summary>
	/// Lists the drawings whose block data the template extracts and saves the template to a .blk
	/// file. The caller's drawing list is changed in place; OK means the template was saved, to
	/// the path GetBlkFilePath returns.
	/// </summary>
	public class PublishBlockTemplateDialog : Form
	{
		private Label label1;
		private ListBox listDrawings;
		private Button btnAdd;
		private Button btnRemove;
		private Label label2;
		private TextBox textBlkFile;
		private Button btnBrowse;
		private Label labelError;
		private Button btnOK;
		private Button btnCancel;

		private DrawingDataSet mDrawingDataSet;
		/// <summary>
		/// The caller's own collection, not a copy, so adds and removes made here remain in it even
		/// after Cancel.
		/// </summary>
		private StringCollection mDwgList;
		private string mSavedBlkFile = "";

		public PublishBlockTemplateDialog(DrawingDataSet dataSet, StringCollection dwgList, string blkFile, bool edit)
		{
			mDrawingDataSet = dataSet;
			mDwgList = dwgList;

			InitializeComponent();

			this.Text = LocalResources.GetString(edit ? "TitleEdit" : "TitleNew");
			foreach (string dwg in mDwgList)
				listDrawings.Items.Add(dwg);
			textBlkFile.Text = blkFile;
		}

		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(PublishBlockTemplateDialog));
			this.label1 = new Label();
			this.listDrawings = new ListBox();
			this.btnAdd = new Button();
			this.btnRemove = new Button();
			this.label2 = new Label();
			this.textBlkFile = new TextBox();
			this.btnBrowse = new Button();
			this.labelError = new Label();
			this.btnOK = new Button();
			this.btnCancel = new Button();
			this.SuspendLayout();

			this.label1.Name = "label1";
			this.label1.SetBounds(12, 12, 376, 18);
			resources.ApplyResources(this.label1, "label1");
			this.listDrawings.Name = "listDrawings";
			this.listDrawings.SetBounds(12, 34, 290, 150);
			this.listDrawings.HorizontalScrollbar = true;
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.SetBounds(312, 34, 76, 23);
			resources.ApplyResources(this.btnAdd, "btnAdd");
			this.btnAdd.Click += new EventHandler(this.btnAdd_Click);
			this.btnRemove.Name = "btnRemove";
			this.btnRemove.SetBounds(312, 63, 76, 23);
			resources.ApplyResources(this.btnRemove, "btnRemove");
			this.btnRemove.Click += new EventHandler(this.btnRemove_Click);
			this.label2.Name = "label2";
			this.label2.SetBounds(12, 194, 376, 18);
			resources.ApplyResources(this.label2, "label2");
			this.textBlkFile.Name = "textBlkFile";
			this.textBlkFile.SetBounds(12, 215, 290, 20);
			this.btnBrowse.Name = "btnBrowse";
			this.btnBrowse.SetBounds(312, 213, 76, 23);
			resources.ApplyResources(this.btnBrowse, "btnBrowse");
			this.btnBrowse.Click += new EventHandler(this.btnBrowse_Click);
			this.labelError.Name = "labelError";
			this.labelError.SetBounds(12, 242, 376, 18);
			this.labelError.ForeColor = Color.DarkRed;
			this.btnOK.Name = "btnOK";
			this.btnOK.SetBounds(232, 268, 75, 23);
			resources.ApplyResources(this.btnOK, "btnOK");
			this.btnOK.Click += new EventHandler(this.btnOK_Click);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.SetBounds(313, 268, 75, 23);
			this.btnCancel.DialogResult = DialogResult.Cancel;
			resources.ApplyResources(this.btnCancel, "btnCancel");

			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new Size(400, 302);
			this.Controls.AddRange(new Control[] { this.label1, this.listDrawings, this.btnAdd, this.btnRemove,
				this.label2, this.textBlkFile, this.btnBrowse, this.labelError, this.btnOK, this.btnCancel });
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.ShowInTaskbar = false;
			this.StartPosition = FormStartPosition.CenterParent;
			this.Name = "PublishBlockTemplateDialog";
			this.ResumeLayout(false);
		}

		/// <summary>
		/// The file the template was saved to; empty unless OK saved it.
		/// </summary>
		public string GetBlkFilePath()
		{
			return mSavedBlkFile;
		}

		private void btnAdd_Click(object sender, EventArgs e)
		{
			using (OpenFileDialog dlg = new OpenFileDialog())
			{
				dlg.Filter = LocalResources.GetString("DwgFilter");
				dlg.Multiselect = true;
				if (dlg.ShowDialog(this) != DialogResult.OK)
					return;
				foreach (string file in dlg.FileNames)
					AddDrawing(file);
			}
		}

		// A drawing is listed once, whatever the case of its name.
		private void AddDrawing(string file)
		{
			// A linear scan that also catches repeats within one multiselect batch, because each
			// added file joins mDwgList at once; for example, C:\A.dwg is skipped when c:\a.dwg is
			// listed.
			foreach (string dwg in mDwgList)
				if (string.Compare(dwg, file, StringComparison.OrdinalIgnoreCase) == 0)
					return;
			mDwgList.Add(file);
			listDrawings.Items.Add(file);
		}

		private void btnRemove_Click(object sender, EventArgs e)
		{
			int index = listDrawings.SelectedIndex;
			if (index < 0)
				return;
			// One index serves both lists, which works only while every change touches both in the
			// same order.
			mDwgList.RemoveAt(index);
			listDrawings.Items.RemoveAt(index);
		}

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			using (SaveFileDialog dlg = new SaveFileDialog())
			{
				dlg.Filter = LocalResources.GetString("BlkFilter");
				dlg.DefaultExt = "blk";
				dlg.FileName = textBlkFile.Text;
				if (dlg.ShowDialog(this) == DialogResult.OK)
					textBlkFile.Text = dlg.FileName;
			}
		}

		// The template takes the listed drawings (open ones by their database) and is written to
		// the .blk file; the dialog stays open with a message when there is no name or the file
		// can't be written.
		private void btnOK_Click(object sender, EventArgs e)
		{
			string path = textBlkFile.Text.Trim();
			if (path.Length == 0)
			{
				labelError.Text = LocalResources.GetString("NoBlkFile");
				return;
			}
			// Only a name with no extension gets .blk, so "plan" becomes "plan.blk" while
			// "plan.txt" is saved as typed.
			if (!Path.HasExtension(path))
				path = Path.ChangeExtension(path, "blk");

			Template template = (mDrawingDataSet != null) ? mDrawingDataSet.Template : new Template();
			// Cleared first so that drawings removed in the dialog leave the template; it is then
			// refilled in list order.
			template.ExtractSettings.Drawings.Clear();
			foreach (string dwg in mDwgList)
				BlockTemplateDialogMgr.AddDwgToTemplate(dwg, template);
			try
			{
				template.Save(path);
			}
			catch (Exception ex)
			{
				// Only file errors are shown on the form; any other exception is rethrown
				// unchanged.
				if (!(ex is IOException) && !(ex is UnauthorizedAccessException))
					throw;
				labelError.Text = String.Format(LocalResources.GetString("CantSave"), path);
				return;
			}
			// Set before DialogResult closes the form, so the path is ready once ShowDialog
			// returns OK.
			mSavedBlkFile = path;
			this.DialogResult = DialogResult.OK;
		}
	}
}
