/*
 * A modal Windows Forms dialog that attaches an underlay file to the active AutoCAD drawing. It
 * records underlay definitions in a per-type subdictionary of the drawing's named objects
 * dictionary, through the document's top transaction, which must stay open while the dialog is
 * used. On load it lists the loaded definitions of the requested type and adds the incoming file
 * under a unique key. Choosing a name fills the item list from the caller's sheets or from the
 * file itself. Browse swaps the incoming entry, and the path type rewrites the selected
 * definition's path. OK re-keys the chosen definition with the selected item's name; Result and
 * Settings then read the user's choices.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Windows;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Windows.Forms;
using System.IO;
using Autodesk.AutoCAD.Geometry;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using DIALOG = System.Windows.Forms;
using System.ComponentModel.Design;
using Autodesk.AutoCAD.Internal;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.Underlay
{
	/// <summary>
	/// Form that holds the name, item, path type and placement controls. It keeps three pieces of
	/// state between handlers: the sheet array, the key of the entry it added, and a one-shot flag
	/// telling the name selection handler to reuse that array.
	/// </summary>
	internal class AttachUnderlayDialog : System.Windows.Forms.Form
	{
		private Button btn_ok;
		private Button btn_cancel;
		private Button btn_help;
        /// <summary>
        /// Shows the items of the selected file. Its DataSource is always an UnderlayItem array,
        /// and its SelectedItem feeds the scale, message and Result.
        /// </summary>
        private ToolTipListBox ListBox;
        private GroupBox groupBoxInsertionPoint;
        private GroupBox groupBoxRotation;
		private System.Windows.Forms.Label labelListBox;
        private ComboBox comboBoxName;
        private Label labelName;
        private CheckBox checkBoxSpecifyInsertionPt;
        private GroupBox groupBoxScale;
        private GroupBox groupBoxPathType;
        private ComboBox comboBoxPathType;
        private TextBox textBoxXpos;
        private TextBox textBoxYpos;
        private TextBox textBoxZpos;
        private CheckBox checkBoxSpecifyScale;
        private TextBox textBoxScale;
        private Label labelAngle;
        private Button buttonBrowse;
        private Label labelY;
        private Label labelZ;
        private Label labelX;
		private System.ComponentModel.Container components = null;
		private CheckBox checkBoxSpecifyRotation;
        private TextBox textBoxRotation;
        private Panel panelInsertionInfo;
        private Panel panelNameandBrowse;
        /// <summary>
        /// Help context ids; the constructor maps each one to its control through m_helpProvider.
        /// </summary>
        private const int HIDC_UNDERLAYATTACH_NAMECOMBOBOX = 1;
        private const int HIDC_UNDERLAYATTACH_PATHTYPECOMBOBOX = 2;
        private const int HIDC_UNDERLAYATTACH_ITEMSLISTBOX = 3;
        private const int HIDC_UNDERLAYATTACH_SAVEDPATHLABEL = 4;
        private const int HIDC_UNDERLAYATTACH_FOUNDINPATHLABEL = 5;
        private const int HIDC_UNDERLAYATTACH_POSITIONGROUP = 6;
        private const int HIDC_UNDERLAYATTACH_SCALEGROUP = 7;
        private const int HIDC_UNDERLAYATTACH_ROTATIONGROUP = 8;
        private const int HIDC_UNDERLAYATTACH_POSITIONXTEXT = 9;
        private const int HIDC_UNDERLAYATTACH_POSITIONYTEXT = 10;
        private const int HIDC_UNDERLAYATTACH_POSITIONZTEXT = 11;
        private const int HIDC_UNDERLAYATTACH_PATHTYPEGROUP = 12;
        private const int HIDC_UNDERLAYATTACH_SCALECHECKBOX = 13;
        private const int HIDC_UNDERLAYATTACH_POSITIONCHECKBOX = 14;
        private const int HIDC_UNDERLAYATTACH_ROTATIONCHECKBOX = 15;
        private const int HIDC_UNDERLAYATTACH_BTNBROWSE = 16;
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider m_helpProvider = null;
        private Label labelSavedPath;
        private Label labelFoundIn;
		/// <summary>
		/// Path of the file being attached. The caller sets it before the dialog is shown, and
		/// ReplaceCurrentUnderlayWith overwrites it after Browse.
		/// </summary>
		private string m_IncomingFile = null;
		/// <summary>
		/// Dictionary key under which this dialog added the incoming definition, or null. It lets
		/// later steps remove or rename that entry without touching definitions that were already
		/// in the drawing.
		/// </summary>
		private string m_IncomingKey = null;
        /// <summary>
        /// False while OnLoad runs, so the relative-path warning is not shown while saved settings
        /// are being restored.
        /// </summary>
        private bool m_bDisplayMessages;
        /// <summary>
        /// Feeds the help topic, the resource key lookups, the message texts and the open-file
        /// filter.
        /// </summary>
        private string m_underlayExtension = null;
        /// <summary>
        /// Concrete UnderlayDefinition type. Activator instantiates it, and it also picks which
        /// named-objects subdictionary is used.
        /// </summary>
        private Type m_underlayDefType = null;

        private UnderlayHost m_host = null;
        /// <summary>
        /// Items of the file most recently opened for attaching. The name selection handler binds
        /// them once when m_bAlreadyCalledGetFile is set, and Dispose releases them.
        /// </summary>
        private UnderlayItem[] m_sheets = null;
        /// <summary>
        /// One-shot flag. When true, the next name selection binds m_sheets instead of opening the
        /// file again; that handler clears it.
        /// </summary>
        bool m_bAlreadyCalledGetFile = false;
        private Label contentMessage;
        /// <summary>
        /// Check box and path type states saved from the last use; OnLoad restores them.
        /// </summary>
        private UnderlayAttachDlgSettings m_settings;

		/// <summary>
		/// Stores the arguments before InitializeComponent, because the help setup and titles below
		/// depend on the extension. The controls can only be registered with the help provider
		/// after InitializeComponent has created them.
		/// </summary>
		public AttachUnderlayDialog(UnderlayAttachDlgSettings settings, Type underlayType, UnderlayHost host, UnderlayItem[] sheets, string extension)
		{
            m_settings = settings;
            m_underlayExtension = extension;
            m_underlayDefType = underlayType;
            m_host = host;
            m_sheets = sheets;  

			//	
			// help
			//
			m_helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            // Both help strings start with the extension, so for example "PDF" gives the topic
            // "PDFATTACH" and the prefix "PDFA".
            m_helpProvider.HelpTopic = m_underlayExtension + "ATTACH";
            m_helpProvider.HelpPrefix = m_underlayExtension+"A";

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_helpProvider.Add(this.comboBoxName, HIDC_UNDERLAYATTACH_NAMECOMBOBOX);
			m_helpProvider.Add(this.comboBoxPathType, HIDC_UNDERLAYATTACH_PATHTYPECOMBOBOX);
			m_helpProvider.Add(this.ListBox, HIDC_UNDERLAYATTACH_ITEMSLISTBOX);
			m_helpProvider.Add(this.labelSavedPath, HIDC_UNDERLAYATTACH_SAVEDPATHLABEL);
			m_helpProvider.Add(this.labelFoundIn, HIDC_UNDERLAYATTACH_FOUNDINPATHLABEL);
			m_helpProvider.Add(this.groupBoxInsertionPoint, HIDC_UNDERLAYATTACH_POSITIONGROUP);
			m_helpProvider.Add(this.groupBoxScale, HIDC_UNDERLAYATTACH_SCALEGROUP);
			m_helpProvider.Add(this.groupBoxRotation, HIDC_UNDERLAYATTACH_ROTATIONGROUP);
			m_helpProvider.Add(this.textBoxXpos, HIDC_UNDERLAYATTACH_POSITIONXTEXT);
			m_helpProvider.Add(this.textBoxYpos, HIDC_UNDERLAYATTACH_POSITIONYTEXT);
			m_helpProvider.Add(this.textBoxZpos, HIDC_UNDERLAYATTACH_POSITIONZTEXT);
			m_helpProvider.Add(this.groupBoxPathType, HIDC_UNDERLAYATTACH_PATHTYPEGROUP);
			m_helpProvider.Add(this.checkBoxSpecifyScale, HIDC_UNDERLAYATTACH_SCALECHECKBOX);
			m_helpProvider.Add(this.checkBoxSpecifyInsertionPt, HIDC_UNDERLAYATTACH_POSITIONCHECKBOX);
			m_helpProvider.Add(this.checkBoxSpecifyRotation, HIDC_UNDERLAYATTACH_ROTATIONCHECKBOX);
			m_helpProvider.Add(this.buttonBrowse, HIDC_UNDERLAYATTACH_BTNBROWSE);
			// The three standard buttons are registered with fixed context ids instead of the
			// constants declared above.
			m_helpProvider.Add(this.btn_ok, 65537);
			m_helpProvider.Add(this.btn_cancel, 65538);
			m_helpProvider.Add(this.btn_help, 65539);
			// The title resource is a format string that receives the extension.
			this.Text = String.Format(LocalResources.GetString("IDS_ATTACHDIALOGTITLE"), m_underlayExtension);
            // The resource key itself is built from the extension, for example
            // IDS_PDFLISTBOXLABEL.
            labelListBox.Text = LocalResources.GetString(string.Format("IDS_{0}LISTBOXLABEL", m_underlayExtension));
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				// Disposes each item still bound to the list, then every element of m_sheets.
				for ( int i = 0; i < ListBox.Items.Count; i++ )
				{
                    (ListBox.Items[i] as UnderlayItem).Dispose();
				}

                if (m_sheets != null )
                {
                    for (int j = 0; j < m_sheets.Length; j++)
                    {
                        m_sheets[j].Dispose();
                    }
                }


				if( components != null )
				{
                    components.Dispose();
				}
			}
			base.Dispose( disposing );
			// Forces a collection and waits for pending finalizers, so that released wrappers are
			// finalized before Dispose returns.
			System.GC.Collect();
			System.GC.WaitForPendingFinalizers() ;
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			 System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AttachUnderlayDialog));
            this.btn_ok = new System.Windows.Forms.Button();
            this.btn_cancel = new System.Windows.Forms.Button();
            this.btn_help = new System.Windows.Forms.Button();
            this.buttonBrowse = new System.Windows.Forms.Button();
            this.ListBox = new Autodesk.AutoCAD.Underlay.ToolTipListBox();
            this.groupBoxInsertionPoint = new System.Windows.Forms.GroupBox();
            this.textBoxZpos = new System.Windows.Forms.TextBox();
            this.textBoxYpos = new System.Windows.Forms.TextBox();
            this.textBoxXpos = new System.Windows.Forms.TextBox();
            this.labelY = new System.Windows.Forms.Label();
            this.labelZ = new System.Windows.Forms.Label();
            this.labelX = new System.Windows.Forms.Label();
            this.checkBoxSpecifyInsertionPt = new System.Windows.Forms.CheckBox();
            this.groupBoxRotation = new System.Windows.Forms.GroupBox();
            this.textBoxRotation = new System.Windows.Forms.TextBox();
            this.checkBoxSpecifyRotation = new System.Windows.Forms.CheckBox();
            this.labelAngle = new System.Windows.Forms.Label();
            this.groupBoxScale = new System.Windows.Forms.GroupBox();
            this.textBoxScale = new System.Windows.Forms.TextBox();
            this.checkBoxSpecifyScale = new System.Windows.Forms.CheckBox();
            this.groupBoxPathType = new System.Windows.Forms.GroupBox();
            this.comboBoxPathType = new System.Windows.Forms.ComboBox();
            this.labelListBox = new System.Windows.Forms.Label();
            this.comboBoxName = new System.Windows.Forms.ComboBox();
            this.labelName = new System.Windows.Forms.Label();
            this.panelInsertionInfo = new System.Windows.Forms.Panel();
            this.panelNameandBrowse = new System.Windows.Forms.Panel();
            this.labelSavedPath = new System.Windows.Forms.Label();
            this.labelFoundIn = new System.Windows.Forms.Label();
            this.contentMessage = new System.Windows.Forms.Label();
            this.groupBoxInsertionPoint.SuspendLayout();
            this.groupBoxRotation.SuspendLayout();
            this.groupBoxScale.SuspendLayout();
            this.groupBoxPathType.SuspendLayout();
            this.panelInsertionInfo.SuspendLayout();
            this.panelNameandBrowse.SuspendLayout();
            this.SuspendLayout();
            // 
            // btn_ok
            // 
            resources.ApplyResources(this.btn_ok, "btn_ok");
            this.btn_ok.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btn_ok.Name = "btn_ok";
            this.btn_ok.Click += new System.EventHandler(this.btn_ok_Click);
            // 
            // btn_cancel
            // 
            resources.ApplyResources(this.btn_cancel, "btn_cancel");
            this.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_cancel.Name = "btn_cancel";
            // 
            // btn_help
            // 
            resources.ApplyResources(this.btn_help, "btn_help");
            this.btn_help.Name = "btn_help";
            this.btn_help.Click += new System.EventHandler(this.btn_help_Click);
            // 
            // buttonBrowse
            // 
            resources.ApplyResources(this.buttonBrowse, "buttonBrowse");
            this.buttonBrowse.Name = "buttonBrowse";
            this.buttonBrowse.Click += new System.EventHandler(this.buttonBrowse_Click);
            // 
            // ListBox
            // 
            resources.ApplyResources(this.ListBox, "ListBox");
            this.ListBox.Name = "ListBox";
            this.ListBox.SelectedIndexChanged += new System.EventHandler(this.ListBox_SelectedIndexChanged);
            // 
            // groupBoxInsertionPoint
            // 
            this.groupBoxInsertionPoint.Controls.Add(this.textBoxZpos);
            this.groupBoxInsertionPoint.Controls.Add(this.textBoxYpos);
            this.groupBoxInsertionPoint.Controls.Add(this.textBoxXpos);
            this.groupBoxInsertionPoint.Controls.Add(this.labelY);
            this.groupBoxInsertionPoint.Controls.Add(this.labelZ);
            this.groupBoxInsertionPoint.Controls.Add(this.labelX);
            this.groupBoxInsertionPoint.Controls.Add(this.checkBoxSpecifyInsertionPt);
            this.groupBoxInsertionPoint.Cursor = System.Windows.Forms.Cursors.Default;
            this.groupBoxInsertionPoint.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBoxInsertionPoint.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            resources.ApplyResources(this.groupBoxInsertionPoint, "groupBoxInsertionPoint");
            this.groupBoxInsertionPoint.Name = "groupBoxInsertionPoint";
            this.groupBoxInsertionPoint.TabStop = false;
            // 
            // textBoxZpos
            // 
            resources.ApplyResources(this.textBoxZpos, "textBoxZpos");
            this.textBoxZpos.Name = "textBoxZpos";
            this.textBoxZpos.ReadOnly = true;
            this.textBoxZpos.Leave += new System.EventHandler(this.textBox_Leave);
            // 
            // textBoxYpos
            // 
            resources.ApplyResources(this.textBoxYpos, "textBoxYpos");
            this.textBoxYpos.Name = "textBoxYpos";
            this.textBoxYpos.ReadOnly = true;
            this.textBoxYpos.Leave += new System.EventHandler(this.textBox_Leave);
            // 
            // textBoxXpos
            // 
            resources.ApplyResources(this.textBoxXpos, "textBoxXpos");
            this.textBoxXpos.Name = "textBoxXpos";
            this.textBoxXpos.ReadOnly = true;
            this.textBoxXpos.Leave += new System.EventHandler(this.textBox_Leave);
            // 
            // labelY
            // 
            this.labelY.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.labelY, "labelY");
            this.labelY.Name = "labelY";
            // 
            // labelZ
            // 
            this.labelZ.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.labelZ, "labelZ");
            this.labelZ.Name = "labelZ";
            // 
            // labelX
            // 
            this.labelX.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.labelX, "labelX");
            this.labelX.Name = "labelX";
            // 
            // checkBoxSpecifyInsertionPt
            // 
            this.checkBoxSpecifyInsertionPt.Checked = true;
            this.checkBoxSpecifyInsertionPt.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources(this.checkBoxSpecifyInsertionPt, "checkBoxSpecifyInsertionPt");
            this.checkBoxSpecifyInsertionPt.ForeColor = System.Drawing.SystemColors.ControlText;
            this.checkBoxSpecifyInsertionPt.Name = "checkBoxSpecifyInsertionPt";
            this.checkBoxSpecifyInsertionPt.CheckedChanged += new System.EventHandler(this.checkBox_CheckedChanged);
            // 
            // groupBoxRotation
            // 
            this.groupBoxRotation.BackColor = System.Drawing.SystemColors.Control;
            this.groupBoxRotation.Controls.Add(this.textBoxRotation);
            this.groupBoxRotation.Controls.Add(this.checkBoxSpecifyRotation);
            this.groupBoxRotation.Controls.Add(this.labelAngle);
            this.groupBoxRotation.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBoxRotation.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            resources.ApplyResources(this.groupBoxRotation, "groupBoxRotation");
            this.groupBoxRotation.Name = "groupBoxRotation";
            this.groupBoxRotation.TabStop = false;
            // 
            // textBoxRotation
            // 
            resources.ApplyResources(this.textBoxRotation, "textBoxRotation");
            this.textBoxRotation.Name = "textBoxRotation";
            this.textBoxRotation.Leave += new System.EventHandler(this.textBox_Leave);
            // 
            // checkBoxSpecifyRotation
            // 
            resources.ApplyResources(this.checkBoxSpecifyRotation, "checkBoxSpecifyRotation");
            this.checkBoxSpecifyRotation.ForeColor = System.Drawing.SystemColors.ControlText;
            this.checkBoxSpecifyRotation.Name = "checkBoxSpecifyRotation";
            this.checkBoxSpecifyRotation.CheckedChanged += new System.EventHandler(this.checkBox_CheckedChanged);
            // 
            // labelAngle
            // 
            this.labelAngle.BackColor = System.Drawing.SystemColors.Control;
            this.labelAngle.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.labelAngle, "labelAngle");
            this.labelAngle.Name = "labelAngle";
            // 
            // groupBoxScale
            // 
            this.groupBoxScale.Controls.Add(this.textBoxScale);
            this.groupBoxScale.Controls.Add(this.checkBoxSpecifyScale);
            this.groupBoxScale.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBoxScale.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            resources.ApplyResources(this.groupBoxScale, "groupBoxScale");
            this.groupBoxScale.Name = "groupBoxScale";
            this.groupBoxScale.TabStop = false;
            // 
            // textBoxScale
            // 
            resources.ApplyResources(this.textBoxScale, "textBoxScale");
            this.textBoxScale.Name = "textBoxScale";
            this.textBoxScale.ReadOnly = true;
            this.textBoxScale.Leave += new System.EventHandler(this.textBox_Leave);
            // 
            // checkBoxSpecifyScale
            // 
            this.checkBoxSpecifyScale.Checked = true;
            this.checkBoxSpecifyScale.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources(this.checkBoxSpecifyScale, "checkBoxSpecifyScale");
            this.checkBoxSpecifyScale.ForeColor = System.Drawing.SystemColors.ControlText;
            this.checkBoxSpecifyScale.Name = "checkBoxSpecifyScale";
            this.checkBoxSpecifyScale.CheckedChanged += new System.EventHandler(this.checkBox_CheckedChanged);
            // 
            // groupBoxPathType
            // 
            this.groupBoxPathType.Controls.Add(this.comboBoxPathType);
            this.groupBoxPathType.Cursor = System.Windows.Forms.Cursors.Default;
            this.groupBoxPathType.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBoxPathType.ForeColor = System.Drawing.SystemColors.ControlDarkDark;
            resources.ApplyResources(this.groupBoxPathType, "groupBoxPathType");
            this.groupBoxPathType.Name = "groupBoxPathType";
            this.groupBoxPathType.TabStop = false;
            // 
            // comboBoxPathType
            // 
            this.comboBoxPathType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.comboBoxPathType, "comboBoxPathType");
            this.comboBoxPathType.Items.AddRange(new object[] {
            resources.GetString("comboBoxPathType.Items"),
            resources.GetString("comboBoxPathType.Items1"),
            resources.GetString("comboBoxPathType.Items2")});
            this.comboBoxPathType.Name = "comboBoxPathType";
            this.comboBoxPathType.SelectedIndexChanged += new System.EventHandler(this.comboBoxPathType_SelectedIndexChanged);
            // 
            // labelListBox
            // 
            this.labelListBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.labelListBox.ForeColor = System.Drawing.SystemColors.ControlText;
            resources.ApplyResources(this.labelListBox, "labelListBox");
            this.labelListBox.Name = "labelListBox";
            // 
            // comboBoxName
            // 
            this.comboBoxName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.comboBoxName, "comboBoxName");
            this.comboBoxName.Name = "comboBoxName";
            this.comboBoxName.SelectedIndexChanged += new System.EventHandler(this.comboBoxName_SelectedIndexChanged);
            // 
            // labelName
            // 
            this.labelName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.labelName, "labelName");
            this.labelName.Name = "labelName";
            // 
            // panelInsertionInfo
            // 
            resources.ApplyResources(this.panelInsertionInfo, "panelInsertionInfo");
            this.panelInsertionInfo.Controls.Add(this.groupBoxScale);
            this.panelInsertionInfo.Controls.Add(this.groupBoxPathType);
            this.panelInsertionInfo.Controls.Add(this.groupBoxInsertionPoint);
            this.panelInsertionInfo.Controls.Add(this.groupBoxRotation);
            this.panelInsertionInfo.Name = "panelInsertionInfo";
            // 
            // panelNameandBrowse
            // 
            resources.ApplyResources(this.panelNameandBrowse, "panelNameandBrowse");
            this.panelNameandBrowse.Controls.Add(this.labelSavedPath);
            this.panelNameandBrowse.Controls.Add(this.labelFoundIn);
            this.panelNameandBrowse.Controls.Add(this.comboBoxName);
            this.panelNameandBrowse.Controls.Add(this.buttonBrowse);
            this.panelNameandBrowse.Controls.Add(this.labelName);
            this.panelNameandBrowse.Name = "panelNameandBrowse";
            // 
            // labelSavedPath
            // 
            this.labelSavedPath.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.labelSavedPath, "labelSavedPath");
            this.labelSavedPath.Name = "labelSavedPath";
            // 
            // labelFoundIn
            // 
            this.labelFoundIn.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.labelFoundIn, "labelFoundIn");
            this.labelFoundIn.Name = "labelFoundIn";
            // 
            // contentMessage
            // 
            this.contentMessage.CausesValidation = false;
            this.contentMessage.FlatStyle = System.Windows.Forms.FlatStyle.System;
            resources.ApplyResources(this.contentMessage, "contentMessage");
            this.contentMessage.Name = "contentMessage";
            this.contentMessage.UseMnemonic = false;
            // 
            // AttachUnderlayDialog
            // 
            this.AcceptButton = this.btn_ok;
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.btn_cancel;
            this.Controls.Add(this.contentMessage);
            this.Controls.Add(this.panelNameandBrowse);
            this.Controls.Add(this.btn_help);
            this.Controls.Add(this.btn_cancel);
            this.Controls.Add(this.btn_ok);
            this.Controls.Add(this.panelInsertionInfo);
            this.Controls.Add(this.labelListBox);
            this.Controls.Add(this.ListBox);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AttachUnderlayDialog";
            this.ShowInTaskbar = false;
            this.groupBoxInsertionPoint.ResumeLayout(false);
            this.groupBoxInsertionPoint.PerformLayout();
            this.groupBoxRotation.ResumeLayout(false);
            this.groupBoxRotation.PerformLayout();
            this.groupBoxScale.ResumeLayout(false);
            this.groupBoxScale.PerformLayout();
            this.groupBoxPathType.ResumeLayout(false);
            this.panelInsertionInfo.ResumeLayout(false);
            this.panelNameandBrowse.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Read by OnLoad to build the first name entry; reassigned when Browse picks another file.
		/// </summary>
		public string IncomingFile
		{
			get
			{
				return m_IncomingFile;
			}
			set
			{
				m_IncomingFile = value;
			}
		}

        /// <summary>
        /// Leaves only the item list and the placement fields editable, so a caller can fix which
        /// file and path type are used.
        /// </summary>
        public void DisableFileControls()
        {
            this.comboBoxName.Enabled = false;
            this.buttonBrowse.Enabled = false;
            this.comboBoxPathType.Enabled = false;
        }

        #region "Heleper funcs"

        /// <summary>
        /// Measures the label's current text, which is the prefix, and shrinks the client rectangle
        /// by that width on each side. DrawText with ModifyString and PathEllipsis then shortens s
        /// in place to fit, and the result is appended to the label. Example: a 300 px label with a
        /// 60 px prefix leaves a 180 px box for the path.
        /// </summary>
        static void AddEllipsedText(Label label, string text)
        {
            // The StringBuilder copy gives DrawText a fresh string to alter in place, rather than
            // the caller's string.
            StringBuilder sb = new StringBuilder(text);
            string s = sb.ToString();
            System.Drawing.Size stringSize = TextRenderer.MeasureText(label.Text, label.Font);
            System.Drawing.Rectangle rect = label.ClientRectangle;
            rect.Inflate(-stringSize.Width, 0);

            TextRenderer.DrawText(System.Drawing.Graphics.FromHwnd(label.Handle), s, label.Font, rect, System.Drawing.Color.Black, TextFormatFlags.ModifyString | TextFormatFlags.PathEllipsis);

            label.Text += s;

        }

        /// <summary>
        /// Resets both labels to their resource prefix plus a tab, then appends two paths for the
        /// selected name. The saved path is SelectedValue, so it shows FullPath, RelPath or NoPath
        /// according to the ValueMember that updatePathToType set. The found-in path is the
        /// ActiveFileName of the matching definition, and it stays empty unless that definition is
        /// loaded.
        /// </summary>
        private void UpdateLabels()
        {
            System.Resources.ResourceManager rm = new System.Resources.ResourceManager(typeof(AttachUnderlayDialog));

            labelSavedPath.Text = rm.GetString("labelSavedPath.Text") + '\t';
            labelFoundIn.Text = rm.GetString("labelFoundIn.Text") + '\t';

            if (comboBoxName.SelectedIndex >= 0)
            {
                AddEllipsedText(labelSavedPath, (string)comboBoxName.SelectedValue);
                string foundIn = "";
                string key = ((UnderlayFileInfo)comboBoxName.SelectedItem).Key;

                Database db = Application.DocumentManager.MdiActiveDocument.Database;
                Transaction txn = db.TransactionManager.TopTransaction;
                DBDictionary nod = txn.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead) as DBDictionary;
                ObjectId id;

                string typeDict = UnderlayDefinition.GetDictionaryKey(m_underlayDefType);
                DBDictionary dic = txn.GetObject(nod.GetAt(typeDict), OpenMode.ForRead) as DBDictionary;
                if (dic.Contains(key))
                {
                    id = dic.GetAt(key);
                    UnderlayDefinition ud = txn.GetObject(id, OpenMode.ForRead) as UnderlayDefinition;
                    if (ud.Loaded)
                        foundIn = ud.ActiveFileName;
                }

                AddEllipsedText(labelFoundIn, foundIn);
            }
        }

        /// <summary>
        /// Opens the file through the host and copies its items into a new array before the using
        /// block disposes the file. An empty item list is thrown as InvalidInput, so it falls into
        /// the same catch and produces the no-valid-items message. On failure the message goes to a
        /// message box or to the command line. The exception is then rethrown if bThrowException is
        /// set; otherwise the method returns null.
        /// </summary>
        static public UnderlayItem[] GetSheets(string path,  UnderlayHost host, string extension, bool bThrowException, bool bDisplayMessageBox)
		{
            string error;
            int strID;
            int strIDExplore;
            
            try
			{
                using (UnderlayFile pdfFile = host.GetFile(path, null))
				{
                    UnderlayItem[] sheets = new UnderlayItem[pdfFile.Items.Count];
                    pdfFile.Items.CopyTo(sheets, 0);

					if(sheets.Length == 0)
					{
						// Invalid, no sheet info
						throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidInput);
                    }

                    return sheets;
				}
			}
			catch(Autodesk.AutoCAD.Runtime.Exception ex)
			{
				// For a bad file handle, the message combines the path with two strings loaded
				// from the host application's resource table.
				if(ex.ErrorStatus == ErrorStatus.BadFileHandle)
				{
                    strID = 25726;
                    strIDExplore = 25728;

                    error = path + "\n\n" +
                         UnmanagedResource.LoadString(UnmanagedResource.AcadResourceHandle, strIDExplore) +
                        "\n" +
                        UnmanagedResource.LoadString(UnmanagedResource.AcadResourceHandle, strID);

                }
				else if(ex.ErrorStatus == ErrorStatus.InvalidInput)
				{
					// The format resource key carries the extension, and the path fills the
					// placeholder.
					error = String.Format(LocalResources.GetString(string.Format("ERR_NOVALID{0}ITEMS", extension)), path);
                }
				else if(ex.ErrorStatus == ErrorStatus.FileNotFound)
				{
					error = String.Format(LocalResources.GetString("ERR_FILENOTFOUND"), path);
				}
                else if (ex.ErrorStatus == ErrorStatus.InvalidDwgVersion)
                {
                    error = LocalResources.GetString("ERR__DGNVERSION");
                }
                else if (ex.ErrorStatus == ErrorStatus.FileAccessErr)
                {
                    error = LocalResources.GetString("ERR_FILEACCESS");
                }
                else
                {
                    error = String.Format(LocalResources.GetString("ERR_CANTOPENUNDERLAY"), extension);
                }

                if (bDisplayMessageBox == true)
                {
                    DIALOG.MessageBox.Show(null, error,
                        String.Format(LocalResources.GetString("ERR_DRAWINGNOTSAVETITLE"), extension),
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
				else
				{
                    Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(error + "\n");
				}

                if (bThrowException == true)
                {
                    // A bare throw keeps the original ErrorStatus and stack for the caller.
                    throw;
                }
            }

            return null;
		}

        /// <summary>
        /// Rebinds the item list for the selected name. It only does work when an entry with a
        /// non-null FullPath is selected.
        /// </summary>
        private void UpdateSheets()
        {
            try
            {
                if (comboBoxName.SelectedItem != null)
                {
                    string path = (comboBoxName.SelectedItem as UnderlayFileInfo).FullPath;

                    if (path != null)
                    {
                        // "Dispose" of all the old UnderlayItems
                        foreach (UnderlayItem item in ListBox.Items)
                        {
							item.Dispose();
                        }
                        if (m_sheets != null)
                        {
                            // Sheets already opened by the caller or by Browse are reused.
                            // Otherwise GetSheets runs with throwing enabled, so an unreadable
                            // file reaches the catch below.
                            ListBox.DataSource = m_sheets;
                        }
                        else
                        {
                            ListBox.DataSource = GetSheets(path, m_host, m_underlayExtension, true, true);
                        }

                        ListBox.DisplayMember = "Name";
                        ListBox.Refresh();

                    }
                }
            }
            // If the underlay is corrupt and the user thinks they want to browse
            //   again for a non corrupt version of the same name and "live" defs deal with this
            //   perfectly.
            catch (Autodesk.AutoCAD.Runtime.Exception)
            {
                // The selected definition could not be read, so its key is removed from the type
                // dictionary, if that dictionary exists, and the cached sheets are cleared.
                Database db = Application.DocumentManager.MdiActiveDocument.Database;
                Transaction txn = db.TransactionManager.TopTransaction;
                
                DBDictionary nod = (DBDictionary)txn.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForWrite);
                DBDictionary dic = null;
            
                string typeDict = UnderlayDefinition.GetDictionaryKey(this.m_underlayDefType);

                if (nod.Contains(typeDict))
                {
                    dic = (DBDictionary)txn.GetObject(nod.GetAt(typeDict), OpenMode.ForWrite);
                    string key = (comboBoxName.SelectedItem as UnderlayFileInfo).Key;
                    dic.Remove(key);
                }

                m_sheets = null;
                // If that was the only name, the dialog closes. Otherwise
                // ReplaceCurrentUnderlayWith(null) rebuilds the list without the incoming entry
                // and selects the first remaining name.
                if (comboBoxName.Items.Count <= 1)
                {
                    Close();
                }
                else
                {
                    ReplaceCurrentUnderlayWith(null);

					//reset the linked file path to null
                    comboBoxName.SelectedIndex = 0;
                }

            }
        }

        /// <summary>
        /// Builds a key from the file name, with the sheet separator stripped and repaired into a
        /// valid symbol name. It returns that key at once if no equal UnderlayFileInfo is already
        /// in undInfos. On a clash it finds the first free numeric suffix and offers it in
        /// AttachNewKeyDialog. Cancel returns null. OK takes the typed key and loops again, so that
        /// key is checked as well.
        /// </summary>
        private string GetUniqueKey(string file, ArrayList undInfos)
        {
            bool done = false;
            string key = System.IO.Path.GetFileNameWithoutExtension(file).Replace(LocalResources.GetString("IDS_SHEETKEYSEPARATOR"), "");
            key = SymbolUtilityServices.RepairSymbolName(key, false);
            
            while (!done)
            {
                UnderlayFileInfo ufi = new UnderlayFileInfo(file, key);

                if (!undInfos.Contains(ufi))
                    return key;

                // We have to pop up the attach new key dialog with this key as the recommended key
                // as "key" is not unique add "_0", or "_1" on the end of it until it is.
                {

                    int i = 0;
                    // Example: if "plan" is taken, key becomes "plan_0". Each pass strips the
                    // previous suffix and appends the next, so the first candidate actually tested
                    // is "plan_1", then "plan_2", and so on.
                    key += '_' + i.ToString();
                    do
                    {
                        i++;
                        key = key.Substring(0, key.Length - ('_' + (i - 1).ToString()).Length);
                        key += '_' + i.ToString();
                        ufi = new UnderlayFileInfo(file, key);
                    }
                    while (undInfos.Contains(ufi));

                    using (AttachNewKeyDialog newKeyDlg = new AttachNewKeyDialog(key, file, m_underlayExtension))
                    {
                        // show the dialog and get the result
                        DialogResult result = Application.ShowModalDialog(this as IWin32Window, newKeyDlg);

                        // if the user presses cancel, 
                        if (result == DialogResult.Cancel)
                        {
                            return null;
                        }
                        else if (result == DialogResult.OK)
                        {
                            key = newKeyDlg.Key;
                            // continue around the loop!
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Replaces the entry this dialog added with one for replace, or only removes that entry
        /// when replace is null. The previous incoming path and key are captured first, so the old
        /// entry can be recognised after IncomingFile changes.
        /// </summary>
        private void ReplaceCurrentUnderlayWith(string replace)
        {
            // Get all existing Underlays in dwg which are of the desired type
            string incFile = IncomingFile;
            string m_incKey = m_IncomingKey;

			//switch the s.i. file path
			this.IncomingFile = replace;

			ArrayList undInfos = new ArrayList();
            UnderlayFileInfo undInfo = null;

            // Change the content of the combobox

            foreach (UnderlayFileInfo info in comboBoxName.Items)
            {
                // An entry is dropped only when both its path and its key match the previous
                // incoming entry. Other definitions that share the file stay in the list.
                if (info.FullPath != incFile ||
                    info.Key != m_incKey)
                {
                    undInfos.Add(info);
                }
            }

            if (IncomingFile != null)
            {
                // GetUniqueKey may show the new key dialog. A null key means the user cancelled,
                // so nothing is written to the drawing.
                undInfo = new UnderlayFileInfo(IncomingFile, GetUniqueKey(IncomingFile, undInfos));
				undInfo.IncomingPath = IncomingFile;

                if (undInfo.Key != null)
                {
                    Database db = Application.DocumentManager.MdiActiveDocument.Database;
                    Transaction txn = db.TransactionManager.TopTransaction;
                    DBDictionary nod = (DBDictionary)txn.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForWrite);

                    // Creates and loads a definition of the configured type for the new file
                    // before it is stored.
                    UnderlayDefinition pdfUDef = (UnderlayDefinition)Activator.CreateInstance(m_underlayDefType);
                    pdfUDef.SourceFileName = IncomingFile;
                    pdfUDef.Load(null);


                    string dictKey = UnderlayDefinition.GetDictionaryKey(this.m_underlayDefType);

                    // Creates the type subdictionary the first time a definition of this type is
                    // added. The wrapper is disposed whether or not SetAt succeeds.
                    if (!nod.Contains(dictKey))
                    {
                        DBDictionary dict = new DBDictionary();
                        try
                        {
                            nod.SetAt(dictKey, dict);
                            txn.AddNewlyCreatedDBObject(dict, true);
                        }
                        finally
                        { 
                            dict.Dispose();
                        }
                    }

                    DBDictionary dbDict = txn.GetObject(nod.GetAt(dictKey), OpenMode.ForWrite) as DBDictionary;
                    
                    dbDict.SetAt(undInfo.Key, pdfUDef);
                    // The earlier incoming definition is removed only when its key differs,
                    // because storing under the same key has already replaced it.
                    if (m_IncomingKey != null && m_IncomingKey != undInfo.Key)
                    {
                        dbDict.Remove(m_IncomingKey);
                    }
                        
                    txn.AddNewlyCreatedDBObject(pdfUDef, true);

                    // The new entry goes first, so selecting index 0 below picks it.
                    undInfos.Insert(0, undInfo);
                    m_IncomingKey = undInfo.Key;
                }                    
            }

            // Binding a new list raises the name selection change, which consumes
            // m_bAlreadyCalledGetFile and rebinds the item list. updatePathToType then applies the
            // current path type to the new selection.
            comboBoxName.DataSource = undInfos;
            comboBoxName.SelectedIndex = 0;

            updatePathToType();
        }
        #endregion "Heleper funcs"

        /// <summary>
        /// Reopens the file dialog until the chosen file yields sheets or the user cancels.
        /// GetSheets shows a warning for each unreadable file instead of throwing.
        /// </summary>
        private void buttonBrowse_Click(object sender, System.EventArgs e)
        {
            string prompt = String.Format(LocalResources.GetString("ID_OPENFILEDIA_TITLE"), m_underlayExtension);

            Autodesk.AutoCAD.Windows.OpenFileDialog openDialog = new Autodesk.AutoCAD.Windows.OpenFileDialog(prompt, "", m_underlayExtension,
                m_underlayExtension+"openDialog", 0);

            UnderlayItem[] sheets = null;
            while ((sheets == null) && openDialog.ShowDialog() == DialogResult.OK)
            {
                sheets = GetSheets(openDialog.Filename, m_host, m_underlayExtension, false, true);
                // Tells the name selection handler that these sheets are ready, so the file is not
                // opened a second time.
                m_bAlreadyCalledGetFile = (sheets != null);
            }
            if (sheets != null)
            {
                m_sheets = sheets;

                ReplaceCurrentUnderlayWith(openDialog.Filename);
            }

        }

		/// <summary>
		/// Collects the key of every loaded definition of the configured type, including
		/// subclasses. It adds the incoming file under a unique key when sheets were supplied,
		/// binds the names and restores the saved settings. It also runs the text box normalisation
		/// once, so the fields start in display format.
		/// </summary>
		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad(e);
            m_bDisplayMessages = false;

			// Get all existing Underlays in dwg which are of the desired type
			ArrayList undInfos = new ArrayList();
			UnderlayFileInfo undInfo = null;

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            Transaction txn = db.TransactionManager.TopTransaction;

            // The named objects dictionary is opened for write because the incoming definition,
            // and possibly its type subdictionary, may be added below.
            DBDictionary nod = (DBDictionary)txn.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForWrite);
            DBDictionary dic = null;
               
            string typeDict = UnderlayDefinition.GetDictionaryKey(m_underlayDefType);

            if (nod.Contains(typeDict))
            {
                dic = (DBDictionary)txn.GetObject(nod.GetAt(typeDict), OpenMode.ForWrite);

                foreach(DBDictionaryEntry item in dic)
                {
                   DictionaryEntry dictEntry = (DictionaryEntry)item;

                   UnderlayDefinition ud = (UnderlayDefinition)txn.GetObject((ObjectId)dictEntry.Value, OpenMode.ForRead);

                    if (this.m_underlayDefType.IsAssignableFrom(ud.GetType()) && ud.Loaded)
                    {
                        UnderlayFileInfo fileInfo = new UnderlayFileInfo(ud.ActiveFileName, (string)dictEntry.Key);
                        undInfos.Add(fileInfo);
                    }
                }
            }
			
			// The incoming file is checked against the existing keys, so an attach of a file that
			// is already present can prompt for a new key here.
			undInfo = new UnderlayFileInfo(IncomingFile, GetUniqueKey(IncomingFile, undInfos));
            undInfo.IncomingPath = IncomingFile;

            // A definition is created only when a key was accepted and the caller supplied sheets.
            // Otherwise the list shows just the existing definitions, and m_IncomingKey stays
            // null.
            if (undInfo.Key != null && m_sheets != null)
            {
                UnderlayDefinition pdfUDef = (UnderlayDefinition)Activator.CreateInstance(m_underlayDefType);
                pdfUDef.SourceFileName = IncomingFile;
                pdfUDef.Load(null);

                string dictKey = UnderlayDefinition.GetDictionaryKey(m_underlayDefType);
                if (!nod.Contains(dictKey))
                {
                    DBDictionary dict = new DBDictionary();
                    try
                    {
                         nod.SetAt(dictKey, dict);
                        txn.AddNewlyCreatedDBObject(dict, true);
                    }
                    finally
                    {
                        dict.Dispose();
                    }
                }

                DBDictionary dbDict = txn.GetObject(nod.GetAt(dictKey), OpenMode.ForWrite) as DBDictionary;
                dbDict.SetAt(undInfo.Key, pdfUDef);
                txn.AddNewlyCreatedDBObject(pdfUDef, true);

                undInfos.Insert(0, undInfo);
            }

            // Index 0 is set before binding the names, so the first selection change sees
            // full-path mode.
            comboBoxPathType.SelectedIndex = 0;

            comboBoxName.DisplayMember = "Key";
            // This is set just before the DataSource assignment, whose selection change consumes
            // the flag and binds the caller's sheets; they belong to the first name only when the
            // incoming entry was added above.
            m_bAlreadyCalledGetFile = (undInfo.Key != null && m_sheets != null);
            comboBoxName.DataSource = undInfos;
            comboBoxName.SelectedIndex = 0;

            // Restore the checkbox states from the last use of the dialog
            checkBoxSpecifyScale.Checked = m_settings.ScaleCheck;
            checkBoxSpecifyRotation.Checked = m_settings.RotationCheck;
            checkBoxSpecifyInsertionPt.Checked = m_settings.InsertionCheck;
            // Restoring the path type runs updatePathToType only if the index actually changes,
            // and the warning stays off because m_bDisplayMessages is still false.
            comboBoxPathType.SelectedIndex = m_settings.PathTypeIndex;

			// Normalize the initial text box values.
			textBox_Leave(this.textBoxRotation, new EventArgs());
			textBox_Leave(this.textBoxScale, new EventArgs());
			textBox_Leave(this.textBoxXpos, new EventArgs());
			textBox_Leave(this.textBoxYpos, new EventArgs());
			textBox_Leave(this.textBoxZpos, new EventArgs());
            
            // Messages are switched back on and the incoming key is recorded only after all
            // load-time events have run.
            m_bDisplayMessages = true;
            m_IncomingKey = undInfo.Key;
		}

        /// <summary>
        /// Points a definition at newPath while keeping its current item. If the definition is open
        /// for read, it is upgraded for the change and downgraded afterwards, so the caller's open
        /// mode is preserved. It does nothing when either argument is null.
        /// </summary>
        private static void updatePath(UnderlayDefinition underlayDef, string newPath)
        {
            if (underlayDef == null || newPath == null)
            {
                return;
            }
            bool bUpgraded = false;
            if (!underlayDef.IsWriteEnabled)
            {
                underlayDef.UpgradeOpen();
                bUpgraded = true;
            }
            UnderlayItem item = underlayDef.UnderlayItem;
            string oldpath = underlayDef.ActiveFileName;

            underlayDef.SetUnderlayItem(newPath, oldpath, item);

            if (bUpgraded == true)
            {
                underlayDef.DowngradeOpen();
            }
        }

        /// <summary>
        /// Returns the definition stored under the selected name's key, opened for read. It returns
        /// null when nothing is selected, the type subdictionary is missing, or the key is not in
        /// it.
        /// </summary>
        private UnderlayDefinition GetSelectedUnderlay()
        { 
            UnderlayFileInfo selItem = comboBoxName.SelectedItem as UnderlayFileInfo;
            if (selItem == null) 
            {
                return null;
            }

            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            Transaction txn = db.TransactionManager.TopTransaction;
            DBDictionary nod = txn.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead) as DBDictionary;
            ObjectId id;
            string typeDict = UnderlayDefinition.GetDictionaryKey(m_underlayDefType);
            if (!nod.Contains(typeDict))
            {
                return null;
            }

            DBDictionary dic = txn.GetObject(nod.GetAt(typeDict), OpenMode.ForRead) as DBDictionary;
            if (selItem != null && dic.Contains(selItem.Key))
            {
                id = dic.GetAt(selItem.Key);
                UnderlayDefinition ud = txn.GetObject(id, OpenMode.ForRead) as UnderlayDefinition;
                return ud;
            }
            return null;
        }

        /// <summary>
        /// Applies the path type to the selected definition and to what the name combo reports as
        /// its value. Index 0 uses the full path, 1 the relative path and 2 no path. Setting
        /// comboBoxPathType.SelectedIndex inside this method re-enters it through the change
        /// handler. The outer call then finishes with newPath still null, so it only refreshes the
        /// controls.
        /// </summary>
        private void updatePathToType()
        {
            UnderlayDefinition underlayDef = GetSelectedUnderlay();
            UnderlayFileInfo fileSheetInfo = comboBoxName.SelectedItem as UnderlayFileInfo;
            string newPath = null;
            switch (comboBoxPathType.SelectedIndex)
            {
                case 0:
                    comboBoxName.ValueMember = "FullPath";
                    if (fileSheetInfo != null && underlayDef != null)
                    {
                        // For the incoming file, the path as it was browsed is preferred over the
                        // definition's resolved ActiveFileName.
                        if (fileSheetInfo.IncomingPath != null)
                        {
                            newPath = fileSheetInfo.IncomingPath;
                        }
                        else
                        {
                            newPath = underlayDef.ActiveFileName;
                        }
                    }
                    break;

                case 1: //Relative file path
                    // DWGTITLED is 1 only when the drawing has been saved under a name, which a
                    // relative path needs as its base.
                    if ((short)Application.GetSystemVariable("DWGTITLED") == 1)
                    {
                        comboBoxName.ValueMember = "RelPath";
                        // A null RelPath means no relative path can be formed for this file. The
                        // type falls back to full path, with a warning unless OnLoad is still
                        // running.
                        if (comboBoxName.SelectedValue == null)
                        {
                            if (m_bDisplayMessages)
                            {
                                DIALOG.MessageBox.Show(null, LocalResources.GetString("ERR_RELPATH"),
                                   String.Format(LocalResources.GetString("ERR_DRAWINGNOTSAVETITLE"), m_underlayExtension),
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                            comboBoxPathType.SelectedIndex = 0;
                        }
                        else if (fileSheetInfo != null)
                        {
                            newPath = fileSheetInfo.RelPath;
                        }
                    }
                    else if (comboBoxName.ValueMember == "NoPath")
                    {
                        DIALOG.MessageBox.Show(null, String.Format(LocalResources.GetString("ERR_DRAWINGNOTSAVE_FULLPATH"), m_underlayExtension), String.Format(LocalResources.GetString("ERR_DRAWINGNOTSAVETITLE"), m_underlayExtension),
                             MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        comboBoxPathType.SelectedIndex = 0;
                    }
                    else
                    {
                        DIALOG.MessageBox.Show(null, String.Format(LocalResources.GetString("ERR_DRAWINGNOTSAVE_NOPATH"), m_underlayExtension), String.Format(LocalResources.GetString("ERR_DRAWINGNOTSAVETITLE"), m_underlayExtension),
                            MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        comboBoxPathType.SelectedIndex = 2;
                    }
                    break;

                case 2:
                    comboBoxName.ValueMember = "NoPath";
                    if (fileSheetInfo != null)
                    {
                        newPath = fileSheetInfo.NoPath;
                    }
                    break;
            }

            if (newPath != null && underlayDef != null)
            {
                updatePath(underlayDef, newPath);
            }

            comboBoxName.Refresh();
            UpdateLabels();
        }

        private void comboBoxPathType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            updatePathToType();
        }

        private void btn_help_Click(object sender, System.EventArgs e)
        {
            m_helpProvider.InvokeHelp();
        }

        private void checkBox_CheckedChanged(object sender, System.EventArgs e)
        {
            // Matches the sender by control name. Each branch flips ReadOnly and Enabled from
            // their current values instead of setting them from Checked, so every real change of a
            // check box inverts its fields exactly once.
            CheckBox cb = (CheckBox)sender;

            if (cb.Name == checkBoxSpecifyInsertionPt.Name)
            {
                textBoxXpos.ReadOnly = !textBoxXpos.ReadOnly;
                textBoxYpos.ReadOnly = !textBoxYpos.ReadOnly;
                textBoxZpos.ReadOnly = !textBoxZpos.ReadOnly;

                textBoxXpos.Enabled = !textBoxXpos.Enabled;
                textBoxYpos.Enabled = !textBoxYpos.Enabled;
                textBoxZpos.Enabled = !textBoxZpos.Enabled;

            }
            else if (cb.Name == checkBoxSpecifyRotation.Name)
            {
                textBoxRotation.ReadOnly = !textBoxRotation.ReadOnly;
                textBoxRotation.Enabled = !textBoxRotation.Enabled;
            }
            else if (cb.Name == checkBoxSpecifyScale.Name)
            {
                textBoxScale.ReadOnly = !textBoxScale.ReadOnly;
                textBoxScale.Enabled = !textBoxScale.Enabled;
            }
        }

        /// <summary>
        /// Snapshot saved by the caller for the next use; note that the constructor arguments run
        /// scale, insertion, rotation, path type.
        /// </summary>
        public UnderlayAttachDlgSettings Settings
        {
            get
            {
                return new UnderlayAttachDlgSettings(checkBoxSpecifyScale.Checked, checkBoxSpecifyInsertionPt.Checked,
                                                     checkBoxSpecifyRotation.Checked, comboBoxPathType.SelectedIndex);
            }
        }

        /// <summary>
        /// Parses the fields with the current unit settings into a point, a uniform scale and an
        /// angle. The path is SelectedValue, so it follows the chosen path type. The key is read
        /// after btn_ok_Click has replaced it. Units and extents come from the selected list item,
        /// so a name and an item must both be selected.
        /// </summary>
        public UnderlayAttachDlgParameters Result
        {
            get
            { 
                Point3d position = new Point3d(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(textBoxXpos.Text), Autodesk.AutoCAD.Runtime.Converter.StringToDistance(textBoxYpos.Text), Autodesk.AutoCAD.Runtime.Converter.StringToDistance(textBoxZpos.Text));
                Scale3d scale = new Scale3d(Autodesk.AutoCAD.Runtime.Converter.StringToDistance(textBoxScale.Text));
                double rotation = Autodesk.AutoCAD.Runtime.Converter.StringToAngle(textBoxRotation.Text);
                string path = (string)comboBoxName.SelectedValue;
                string key = ((UnderlayFileInfo)comboBoxName.SelectedItem).Key;
                UnitsValue units = ((UnderlayItem)ListBox.SelectedItem).Units;
                Extents2d extents = ((UnderlayItem)ListBox.SelectedItem).Extents;

                return new UnderlayAttachDlgParameters(checkBoxSpecifyInsertionPt.Checked, checkBoxSpecifyScale.Checked,
                    checkBoxSpecifyRotation.Checked, position, scale, rotation, path, key, units, extents);

            }
        }

        /// <summary>
        /// Parses the field and rewrites it in display format. Scale values below zero are clamped,
        /// so "-2" becomes 0. On a parse failure the field gets its designer default, taken from
        /// textBoxXpos for all three coordinates, a warning titled with the product name appears,
        /// and focus returns to the field.
        /// </summary>
        private void textBox_Leave(object sender, System.EventArgs e)
        {
            TextBox tb = (TextBox)sender;

            try
            {
                if (tb == textBoxRotation)
                {
                    // Do whatever parsing is appropriate for your input box.
                    double d = Autodesk.AutoCAD.Runtime.Converter.StringToAngle(tb.Text);

                    // Make the text box contain the proper paramters.
                    tb.Text = Autodesk.AutoCAD.Runtime.Converter.AngleToString(d);
                }
                else
                {
                    // Do whatever parsing is appropriate for your input box.
                    double d = Autodesk.AutoCAD.Runtime.Converter.StringToDistance(tb.Text);
                    if (tb == textBoxScale)
                    {
                        if (d < 0)
                        {
                            d = 0;
                        }
                    }

                    // Make the text box contain the proper paramters.
                    tb.Text = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(d);
                }
            }
            catch (Autodesk.AutoCAD.Runtime.Exception)
            {
                System.Resources.ResourceManager rm = new System.Resources.ResourceManager(typeof(AttachUnderlayDialog));
                string format = "";
                string defval = "";

                if (tb == textBoxRotation)
                {
                    defval    = rm.GetString("textBoxRotation.Text");
                    format = LocalResources.GetString("ERR_INVALIDROTATION");
                }
                else if (tb == textBoxScale)
                {
                    defval = rm.GetString("textBoxScale.Text");
                    format = LocalResources.GetString("ERR_INVALIDSCALE");
                }
                else if (tb == textBoxXpos ||
                          tb == textBoxYpos ||
                          tb == textBoxZpos)
                {
                    defval = rm.GetString("textBoxXpos.Text");
                    format = LocalResources.GetString("ERR_INVALIDINSERTION");
                }

                DIALOG.MessageBox.Show(this, format, HostApplicationServices.Current.Product, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                tb.Text = defval;
                tb.Focus();
            }
        }

        /// <summary>
        /// Refreshes the path labels and disposes the items bound so far. A normal selection clears
        /// m_sheets, so UpdateSheets opens the file. When the one-shot flag is set, the flag is
        /// cleared and the prepared sheets are bound instead. Selecting item 0 then sets the scale
        /// through ListBox_SelectedIndexChanged.
        /// </summary>
        private void comboBoxName_SelectedIndexChanged(object sender, EventArgs e)
        {
            UpdateLabels();

            // "Dispose" of all the old UnderlayItems
            for (int i = 0; i < ListBox.Items.Count; i++)
            {
                (ListBox.Items[i] as UnderlayItem).Dispose();
            }
            if (!m_bAlreadyCalledGetFile)
            {
                m_sheets = null;
                UpdateSheets();
            }
            else
            {
                m_bAlreadyCalledGetFile = false;
                ListBox.DataSource = m_sheets;
                ListBox.DisplayMember = "Name";
                ListBox.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Runs before the OK result closes the dialog. It stores the chosen item under the key
        /// "name part + separator + item name". Any earlier item suffix is cut at the separator
        /// first, so a later change of item replaces the suffix instead of adding a second one.
        /// </summary>
        private void btn_ok_Click(object sender, System.EventArgs e)
        {
            Database db = Application.DocumentManager.MdiActiveDocument.Database;
            Transaction txn = db.TransactionManager.TopTransaction;
            DBDictionary nod = txn.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForWrite) as DBDictionary;

            UnderlayFileInfo sheetInfo = (UnderlayFileInfo)comboBoxName.SelectedItem;

            string typeDict = UnderlayDefinition.GetDictionaryKey(m_underlayDefType);
            DBDictionary dic = txn.GetObject(nod.GetAt(typeDict), OpenMode.ForWrite) as DBDictionary;

            UnderlayItem currentItem = (UnderlayItem)ListBox.SelectedItem;

            // Create the new key from the file name AND selected sheet
            string separator = LocalResources.GetString("IDS_SHEETKEYSEPARATOR");
            string origKey = sheetInfo.Key;
            string newKey;

            // check to see if the key already contains the separator already,
            // this would be the case if this were not the first time we are switching to a new sheet.
            //
            // If the string already has the separator, we need to find it and remove it and everything else after that.
            int i = origKey.IndexOf(separator);
            // A separator at index 0 is not treated as a suffix, so that key is kept whole.
            if ( i > 0 )
            {
                newKey = origKey.Substring(0, i) + separator + currentItem.Name;
            }
            else
            {
                newKey = origKey + separator + currentItem.Name;
            }
            // just incase there are colons or somthing in it.
            newKey = SymbolUtilityServices.RepairSymbolName(newKey, false);


            // Remove the old underlayDef IF it is not the one that we are attaching
            // OR it was the file that we are attaching, but the sheet we selected changed the key
            if (m_IncomingKey != null && dic.Contains(m_IncomingKey) && (dic.Contains(newKey) || origKey != m_IncomingKey))
            {
                dic.Remove(m_IncomingKey);
            }

            if (origKey != newKey && !dic.Contains(newKey))
            {
                // The dialog's own definition is renamed and retargeted to the item. For a
                // definition that was already in the drawing, a new definition for the same file
                // and item is added beside it, and the original stays unchanged.
                if (origKey == m_IncomingKey)
                {
                    dic.SetName(origKey, newKey);
                    ObjectId id = dic.GetAt(newKey);
                    UnderlayDefinition pdfUDef = (UnderlayDefinition)txn.GetObject(id, OpenMode.ForWrite);
                    pdfUDef.SetUnderlayItem(pdfUDef.SourceFileName, sheetInfo.FullPath, currentItem);
                    
                }
                else
                {
                    ObjectId id = dic.GetAt(origKey);
                    UnderlayDefinition pdfUDef = (UnderlayDefinition)txn.GetObject(id, OpenMode.ForRead);
                    UnderlayDefinition pdfUDefAdd = (UnderlayDefinition)Activator.CreateInstance(m_underlayDefType);
                    pdfUDefAdd.SourceFileName = pdfUDef.SourceFileName;
                    pdfUDefAdd.SetUnderlayItem(pdfUDef.SourceFileName, sheetInfo.FullPath, currentItem);
                    dic.SetAt(newKey, pdfUDefAdd);
                    txn.AddNewlyCreatedDBObject(pdfUDefAdd, true);
                }
            }

            // Result reads this key, so the attachment refers to the item-specific definition.
            sheetInfo.Key = newKey;
        }

        /// <summary>
        /// Sets the scale to the factor from the item's units to the drawing's INSUNITS. Undefined
        /// item units count as the drawing's own, which gives a factor of 1. Example: an item in
        /// inches attached to a millimetre drawing gives 25.4.
        /// </summary>
        private void ListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            UnitsValue curUnits = Application.DocumentManager.MdiActiveDocument.Database.Insunits;
            UnitsValue preUnits = ((UnderlayItem)ListBox.SelectedItem).Units;

            if (preUnits == UnitsValue.Undefined)
            {
                preUnits = curUnits;
            }
            
            textBoxScale.Text = Autodesk.AutoCAD.Runtime.Converter.DistanceToString(UnitsConverter.GetConversionFactor(preUnits, curUnits));

            // Shows the mixed-content notice when the item uses only part of its content, and
            // clears it otherwise.
            if (((UnderlayItem)ListBox.SelectedItem).UsingPartialContent)
            {
                contentMessage.Text = LocalResources.GetString("IDS_MIXEDCONTENT");
            } 
            else
            {
                contentMessage.Text = "";
            }
        }

        /// <summary>
        /// F1 opens the same help as the Help button.
        /// </summary>
        private void AttachUnderlayDialog_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F1)
            {
                m_helpProvider.InvokeHelp();
            }
        }
    }
}
