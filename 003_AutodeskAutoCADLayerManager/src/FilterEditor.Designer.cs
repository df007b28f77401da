namespace Autodesk.AutoCAD.LayerManager {
    partial class FilterEditor {
        private void InitializeComponent() {
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager( typeof( FilterEditor ) );
            this.editName_ = new System.Windows.Forms.TextBox();
            this.labelName_ = new System.Windows.Forms.Label();
            this.btnCancel_ = new System.Windows.Forms.Button();
            this.btnOK_ = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.gridPreview_ = new Autodesk.AutoCAD.LayerManager.LayerGrid();
            this.label1 = new System.Windows.Forms.Label();
            this.splitter_ = new System.Windows.Forms.Splitter();
            this.gridFilter_ = new Autodesk.AutoCAD.LayerManager.FilterGrid();
            this.labelFilterDefinition_ = new System.Windows.Forms.Label();
            this.btnShowExample_ = new System.Windows.Forms.Button();
            this.btnHelp_ = new System.Windows.Forms.Button();
            this.textBoxFilterExpression = new System.Windows.Forms.TextBox();
            this.cmRowHeader_ = new ContextMenu();
            this.ID_FILTERCTX_DUPLICATE = new MenuItem();
            this.ID_FILTERCTX_DELETEROW = new MenuItem();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)( this.gridPreview_ )).BeginInit();
            ((System.ComponentModel.ISupportInitialize)( this.gridFilter_ )).BeginInit();
            this.SuspendLayout();
            // 
            // editName_
            // 
            this.editName_.AccessibleDescription = resources.GetString( "editName_.AccessibleDescription" );
            this.editName_.AccessibleName = resources.GetString( "editName_.AccessibleName" );
            this.editName_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "editName_.Anchor" ) ));
            this.editName_.AutoSize = ((bool)( resources.GetObject( "editName_.AutoSize" ) ));
            this.editName_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "editName_.BackgroundImage" ) ));
            this.editName_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "editName_.Dock" ) ));
            this.editName_.Enabled = ((bool)( resources.GetObject( "editName_.Enabled" ) ));
            this.editName_.Font = ((System.Drawing.Font)( resources.GetObject( "editName_.Font" ) ));
            this.editName_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "editName_.ImeMode" ) ));
            this.editName_.Location = ((System.Drawing.Point)( resources.GetObject( "editName_.Location" ) ));
            this.editName_.MaxLength = ((int)( resources.GetObject( "editName_.MaxLength" ) ));
            this.editName_.Multiline = ((bool)( resources.GetObject( "editName_.Multiline" ) ));
            this.editName_.Name = "editName_";
            this.editName_.PasswordChar = ((char)( resources.GetObject( "editName_.PasswordChar" ) ));
            this.editName_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "editName_.RightToLeft" ) ));
            this.editName_.ScrollBars = ((System.Windows.Forms.ScrollBars)( resources.GetObject( "editName_.ScrollBars" ) ));
            this.editName_.Size = ((System.Drawing.Size)( resources.GetObject( "editName_.Size" ) ));
            this.editName_.TabIndex = ((int)( resources.GetObject( "editName_.TabIndex" ) ));
            this.editName_.Text = resources.GetString( "editName_.Text" );
            this.editName_.TextAlign = ((System.Windows.Forms.HorizontalAlignment)( resources.GetObject( "editName_.TextAlign" ) ));
            this.editName_.Visible = ((bool)( resources.GetObject( "editName_.Visible" ) ));
            this.editName_.WordWrap = ((bool)( resources.GetObject( "editName_.WordWrap" ) ));
            this.editName_.Validating += new System.ComponentModel.CancelEventHandler( this.editName__Validating );
            // 
            // labelName_
            // 
            this.labelName_.AccessibleDescription = resources.GetString( "labelName_.AccessibleDescription" );
            this.labelName_.AccessibleName = resources.GetString( "labelName_.AccessibleName" );
            this.labelName_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "labelName_.Anchor" ) ));
            this.labelName_.AutoSize = ((bool)( resources.GetObject( "labelName_.AutoSize" ) ));
            this.labelName_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "labelName_.Dock" ) ));
            this.labelName_.Enabled = ((bool)( resources.GetObject( "labelName_.Enabled" ) ));
            this.labelName_.Font = ((System.Drawing.Font)( resources.GetObject( "labelName_.Font" ) ));
            this.labelName_.Image = ((System.Drawing.Image)( resources.GetObject( "labelName_.Image" ) ));
            this.labelName_.ImageAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "labelName_.ImageAlign" ) ));
            this.labelName_.ImageIndex = ((int)( resources.GetObject( "labelName_.ImageIndex" ) ));
            this.labelName_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "labelName_.ImeMode" ) ));
            this.labelName_.Location = ((System.Drawing.Point)( resources.GetObject( "labelName_.Location" ) ));
            this.labelName_.Name = "labelName_";
            this.labelName_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "labelName_.RightToLeft" ) ));
            this.labelName_.Size = ((System.Drawing.Size)( resources.GetObject( "labelName_.Size" ) ));
            this.labelName_.TabIndex = ((int)( resources.GetObject( "labelName_.TabIndex" ) ));
            this.labelName_.Text = resources.GetString( "labelName_.Text" );
            this.labelName_.TextAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "labelName_.TextAlign" ) ));
            this.labelName_.Visible = ((bool)( resources.GetObject( "labelName_.Visible" ) ));
            // 
            // btnCancel_
            // 
            this.btnCancel_.AccessibleDescription = resources.GetString( "btnCancel_.AccessibleDescription" );
            this.btnCancel_.AccessibleName = resources.GetString( "btnCancel_.AccessibleName" );
            this.btnCancel_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "btnCancel_.Anchor" ) ));
            this.btnCancel_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "btnCancel_.BackgroundImage" ) ));
            this.btnCancel_.CausesValidation = false;
            this.btnCancel_.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "btnCancel_.Dock" ) ));
            this.btnCancel_.Enabled = ((bool)( resources.GetObject( "btnCancel_.Enabled" ) ));
            this.btnCancel_.FlatStyle = ((System.Windows.Forms.FlatStyle)( resources.GetObject( "btnCancel_.FlatStyle" ) ));
            this.btnCancel_.Font = ((System.Drawing.Font)( resources.GetObject( "btnCancel_.Font" ) ));
            this.btnCancel_.Image = ((System.Drawing.Image)( resources.GetObject( "btnCancel_.Image" ) ));
            this.btnCancel_.ImageAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnCancel_.ImageAlign" ) ));
            this.btnCancel_.ImageIndex = ((int)( resources.GetObject( "btnCancel_.ImageIndex" ) ));
            this.btnCancel_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "btnCancel_.ImeMode" ) ));
            this.btnCancel_.Location = ((System.Drawing.Point)( resources.GetObject( "btnCancel_.Location" ) ));
            this.btnCancel_.Name = "btnCancel_";
            this.btnCancel_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "btnCancel_.RightToLeft" ) ));
            this.btnCancel_.Size = ((System.Drawing.Size)( resources.GetObject( "btnCancel_.Size" ) ));
            this.btnCancel_.TabIndex = ((int)( resources.GetObject( "btnCancel_.TabIndex" ) ));
            this.btnCancel_.Text = resources.GetString( "btnCancel_.Text" );
            this.btnCancel_.TextAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnCancel_.TextAlign" ) ));
            this.btnCancel_.Visible = ((bool)( resources.GetObject( "btnCancel_.Visible" ) ));
            this.btnCancel_.Click += new System.EventHandler( this.btnCancel__Click );
            // 
            // btnOK_
            // 
            this.btnOK_.AccessibleDescription = resources.GetString( "btnOK_.AccessibleDescription" );
            this.btnOK_.AccessibleName = resources.GetString( "btnOK_.AccessibleName" );
            this.btnOK_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "btnOK_.Anchor" ) ));
            this.btnOK_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "btnOK_.BackgroundImage" ) ));
            this.btnOK_.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "btnOK_.Dock" ) ));
            this.btnOK_.Enabled = ((bool)( resources.GetObject( "btnOK_.Enabled" ) ));
            this.btnOK_.FlatStyle = ((System.Windows.Forms.FlatStyle)( resources.GetObject( "btnOK_.FlatStyle" ) ));
            this.btnOK_.Font = ((System.Drawing.Font)( resources.GetObject( "btnOK_.Font" ) ));
            this.btnOK_.Image = ((System.Drawing.Image)( resources.GetObject( "btnOK_.Image" ) ));
            this.btnOK_.ImageAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnOK_.ImageAlign" ) ));
            this.btnOK_.ImageIndex = ((int)( resources.GetObject( "btnOK_.ImageIndex" ) ));
            this.btnOK_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "btnOK_.ImeMode" ) ));
            this.btnOK_.Location = ((System.Drawing.Point)( resources.GetObject( "btnOK_.Location" ) ));
            this.btnOK_.Name = "btnOK_";
            this.btnOK_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "btnOK_.RightToLeft" ) ));
            this.btnOK_.Size = ((System.Drawing.Size)( resources.GetObject( "btnOK_.Size" ) ));
            this.btnOK_.TabIndex = ((int)( resources.GetObject( "btnOK_.TabIndex" ) ));
            this.btnOK_.Text = resources.GetString( "btnOK_.Text" );
            this.btnOK_.TextAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnOK_.TextAlign" ) ));
            this.btnOK_.Visible = ((bool)( resources.GetObject( "btnOK_.Visible" ) ));
            this.btnOK_.Click += new System.EventHandler( this.btnOK__Click );
            // 
            // panel1
            // 
            this.panel1.AccessibleDescription = resources.GetString( "panel1.AccessibleDescription" );
            this.panel1.AccessibleName = resources.GetString( "panel1.AccessibleName" );
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "panel1.Anchor" ) ));
            this.panel1.AutoScroll = ((bool)( resources.GetObject( "panel1.AutoScroll" ) ));
            this.panel1.AutoScrollMargin = ((System.Drawing.Size)( resources.GetObject( "panel1.AutoScrollMargin" ) ));
            this.panel1.AutoScrollMinSize = ((System.Drawing.Size)( resources.GetObject( "panel1.AutoScrollMinSize" ) ));
            this.panel1.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "panel1.BackgroundImage" ) ));
            this.panel1.Controls.Add( this.gridPreview_ );
            this.panel1.Controls.Add( this.label1 );
            this.panel1.Controls.Add( this.splitter_ );
            this.panel1.Controls.Add( this.gridFilter_ );
            this.panel1.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "panel1.Dock" ) ));
            this.panel1.Enabled = ((bool)( resources.GetObject( "panel1.Enabled" ) ));
            this.panel1.Font = ((System.Drawing.Font)( resources.GetObject( "panel1.Font" ) ));
            this.panel1.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "panel1.ImeMode" ) ));
            this.panel1.Location = ((System.Drawing.Point)( resources.GetObject( "panel1.Location" ) ));
            this.panel1.Name = "panel1";
            this.panel1.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "panel1.RightToLeft" ) ));
            this.panel1.Size = ((System.Drawing.Size)( resources.GetObject( "panel1.Size" ) ));
            this.panel1.TabIndex = ((int)( resources.GetObject( "panel1.TabIndex" ) ));
            this.panel1.Text = resources.GetString( "panel1.Text" );
            this.panel1.Visible = ((bool)( resources.GetObject( "panel1.Visible" ) ));
            // 
            // gridPreview_
            // 
            this.gridPreview_.AccessibleDescription = resources.GetString( "gridPreview_.AccessibleDescription" );
            this.gridPreview_.AccessibleName = resources.GetString( "gridPreview_.AccessibleName" );
            this.gridPreview_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "gridPreview_.Anchor" ) ));
            this.gridPreview_.BackgroundColor = System.Drawing.SystemColors.Window;
            this.gridPreview_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "gridPreview_.BackgroundImage" ) ));
            this.gridPreview_.CaptionFont = ((System.Drawing.Font)( resources.GetObject( "gridPreview_.CaptionFont" ) ));
            this.gridPreview_.CaptionText = resources.GetString( "gridPreview_.CaptionText" );
            this.gridPreview_.CaptionVisible = false;
            this.gridPreview_.DataMember = "";
            this.gridPreview_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "gridPreview_.Dock" ) ));
            this.gridPreview_.Enabled = ((bool)( resources.GetObject( "gridPreview_.Enabled" ) ));
            this.gridPreview_.Font = ((System.Drawing.Font)( resources.GetObject( "gridPreview_.Font" ) ));
            this.gridPreview_.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.gridPreview_.IgnoreEndEdit = false;
            this.gridPreview_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "gridPreview_.ImeMode" ) ));
            this.gridPreview_.Location = ((System.Drawing.Point)( resources.GetObject( "gridPreview_.Location" ) ));
            this.gridPreview_.Name = "gridPreview_";
            this.gridPreview_.ReadOnly = true;
            this.gridPreview_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "gridPreview_.RightToLeft" ) ));
            this.gridPreview_.Size = ((System.Drawing.Size)( resources.GetObject( "gridPreview_.Size" ) ));
            this.gridPreview_.TabIndex = ((int)( resources.GetObject( "gridPreview_.TabIndex" ) ));
            this.gridPreview_.TabStop = false;
            this.gridPreview_.Visible = ((bool)( resources.GetObject( "gridPreview_.Visible" ) ));
            // 
            // label1
            // 
            this.label1.AccessibleDescription = resources.GetString( "label1.AccessibleDescription" );
            this.label1.AccessibleName = resources.GetString( "label1.AccessibleName" );
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "label1.Anchor" ) ));
            this.label1.AutoSize = ((bool)( resources.GetObject( "label1.AutoSize" ) ));
            this.label1.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "label1.Dock" ) ));
            this.label1.Enabled = ((bool)( resources.GetObject( "label1.Enabled" ) ));
            this.label1.Font = ((System.Drawing.Font)( resources.GetObject( "label1.Font" ) ));
            this.label1.Image = ((System.Drawing.Image)( resources.GetObject( "label1.Image" ) ));
            this.label1.ImageAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "label1.ImageAlign" ) ));
            this.label1.ImageIndex = ((int)( resources.GetObject( "label1.ImageIndex" ) ));
            this.label1.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "label1.ImeMode" ) ));
            this.label1.Location = ((System.Drawing.Point)( resources.GetObject( "label1.Location" ) ));
            this.label1.Name = "label1";
            this.label1.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "label1.RightToLeft" ) ));
            this.label1.Size = ((System.Drawing.Size)( resources.GetObject( "label1.Size" ) ));
            this.label1.TabIndex = ((int)( resources.GetObject( "label1.TabIndex" ) ));
            this.label1.Text = resources.GetString( "label1.Text" );
            this.label1.TextAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "label1.TextAlign" ) ));
            this.label1.Visible = ((bool)( resources.GetObject( "label1.Visible" ) ));
            // 
            // splitter_
            // 
            this.splitter_.AccessibleDescription = resources.GetString( "splitter_.AccessibleDescription" );
            this.splitter_.AccessibleName = resources.GetString( "splitter_.AccessibleName" );
            this.splitter_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "splitter_.Anchor" ) ));
            this.splitter_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "splitter_.BackgroundImage" ) ));
            this.splitter_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "splitter_.Dock" ) ));
            this.splitter_.Enabled = ((bool)( resources.GetObject( "splitter_.Enabled" ) ));
            this.splitter_.Font = ((System.Drawing.Font)( resources.GetObject( "splitter_.Font" ) ));
            this.splitter_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "splitter_.ImeMode" ) ));
            this.splitter_.Location = ((System.Drawing.Point)( resources.GetObject( "splitter_.Location" ) ));
            this.splitter_.MinExtra = ((int)( resources.GetObject( "splitter_.MinExtra" ) ));
            this.splitter_.MinSize = ((int)( resources.GetObject( "splitter_.MinSize" ) ));
            this.splitter_.Name = "splitter_";
            this.splitter_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "splitter_.RightToLeft" ) ));
            this.splitter_.Size = ((System.Drawing.Size)( resources.GetObject( "splitter_.Size" ) ));
            this.splitter_.TabIndex = ((int)( resources.GetObject( "splitter_.TabIndex" ) ));
            this.splitter_.TabStop = false;
            this.splitter_.Visible = ((bool)( resources.GetObject( "splitter_.Visible" ) ));
            // 
            // gridFilter_
            // 
            this.gridFilter_.AccessibleDescription = resources.GetString( "gridFilter_.AccessibleDescription" );
            this.gridFilter_.AccessibleName = resources.GetString( "gridFilter_.AccessibleName" );
            this.gridFilter_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "gridFilter_.Anchor" ) ));
            this.gridFilter_.BackgroundColor = System.Drawing.SystemColors.Window;
            this.gridFilter_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "gridFilter_.BackgroundImage" ) ));
            this.gridFilter_.CaptionFont = ((System.Drawing.Font)( resources.GetObject( "gridFilter_.CaptionFont" ) ));
            this.gridFilter_.CaptionText = resources.GetString( "gridFilter_.CaptionText" );
            this.gridFilter_.CaptionVisible = false;
            this.gridFilter_.DataMember = "";
            this.gridFilter_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "gridFilter_.Dock" ) ));
            this.gridFilter_.Enabled = ((bool)( resources.GetObject( "gridFilter_.Enabled" ) ));
            this.gridFilter_.Font = ((System.Drawing.Font)( resources.GetObject( "gridFilter_.Font" ) ));
            this.gridFilter_.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.gridFilter_.IgnoreEndEdit = false;
            this.gridFilter_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "gridFilter_.ImeMode" ) ));
            this.gridFilter_.Location = ((System.Drawing.Point)( resources.GetObject( "gridFilter_.Location" ) ));
            this.gridFilter_.Name = "gridFilter_";
            this.gridFilter_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "gridFilter_.RightToLeft" ) ));
            this.gridFilter_.Size = ((System.Drawing.Size)( resources.GetObject( "gridFilter_.Size" ) ));
            this.gridFilter_.TabIndex = ((int)( resources.GetObject( "gridFilter_.TabIndex" ) ));
            this.gridFilter_.Visible = ((bool)( resources.GetObject( "gridFilter_.Visible" ) ));
            this.gridFilter_.ContextMenuPopping += new Autodesk.AutoCAD.LayerManager.BaseGrid.ContextMenuPoppingHandler( this.gridFilter__ContextMenuPopping );
            // 
            // labelFilterDefinition_
            // 
            this.labelFilterDefinition_.AccessibleDescription = resources.GetString( "labelFilterDefinition_.AccessibleDescription" );
            this.labelFilterDefinition_.AccessibleName = resources.GetString( "labelFilterDefinition_.AccessibleName" );
            this.labelFilterDefinition_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "labelFilterDefinition_.Anchor" ) ));
            this.labelFilterDefinition_.AutoSize = ((bool)( resources.GetObject( "labelFilterDefinition_.AutoSize" ) ));
            this.labelFilterDefinition_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "labelFilterDefinition_.Dock" ) ));
            this.labelFilterDefinition_.Enabled = ((bool)( resources.GetObject( "labelFilterDefinition_.Enabled" ) ));
            this.labelFilterDefinition_.Font = ((System.Drawing.Font)( resources.GetObject( "labelFilterDefinition_.Font" ) ));
            this.labelFilterDefinition_.Image = ((System.Drawing.Image)( resources.GetObject( "labelFilterDefinition_.Image" ) ));
            this.labelFilterDefinition_.ImageAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "labelFilterDefinition_.ImageAlign" ) ));
            this.labelFilterDefinition_.ImageIndex = ((int)( resources.GetObject( "labelFilterDefinition_.ImageIndex" ) ));
            this.labelFilterDefinition_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "labelFilterDefinition_.ImeMode" ) ));
            this.labelFilterDefinition_.Location = ((System.Drawing.Point)( resources.GetObject( "labelFilterDefinition_.Location" ) ));
            this.labelFilterDefinition_.Name = "labelFilterDefinition_";
            this.labelFilterDefinition_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "labelFilterDefinition_.RightToLeft" ) ));
            this.labelFilterDefinition_.Size = ((System.Drawing.Size)( resources.GetObject( "labelFilterDefinition_.Size" ) ));
            this.labelFilterDefinition_.TabIndex = ((int)( resources.GetObject( "labelFilterDefinition_.TabIndex" ) ));
            this.labelFilterDefinition_.Text = resources.GetString( "labelFilterDefinition_.Text" );
            this.labelFilterDefinition_.TextAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "labelFilterDefinition_.TextAlign" ) ));
            this.labelFilterDefinition_.Visible = ((bool)( resources.GetObject( "labelFilterDefinition_.Visible" ) ));
            // 
            // btnShowExample_
            // 
            this.btnShowExample_.AccessibleDescription = resources.GetString( "btnShowExample_.AccessibleDescription" );
            this.btnShowExample_.AccessibleName = resources.GetString( "btnShowExample_.AccessibleName" );
            this.btnShowExample_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "btnShowExample_.Anchor" ) ));
            this.btnShowExample_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "btnShowExample_.BackgroundImage" ) ));
            this.btnShowExample_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "btnShowExample_.Dock" ) ));
            this.btnShowExample_.Enabled = ((bool)( resources.GetObject( "btnShowExample_.Enabled" ) ));
            this.btnShowExample_.FlatStyle = ((System.Windows.Forms.FlatStyle)( resources.GetObject( "btnShowExample_.FlatStyle" ) ));
            this.btnShowExample_.Font = ((System.Drawing.Font)( resources.GetObject( "btnShowExample_.Font" ) ));
            this.btnShowExample_.Image = ((System.Drawing.Image)( resources.GetObject( "btnShowExample_.Image" ) ));
            this.btnShowExample_.ImageAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnShowExample_.ImageAlign" ) ));
            this.btnShowExample_.ImageIndex = ((int)( resources.GetObject( "btnShowExample_.ImageIndex" ) ));
            this.btnShowExample_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "btnShowExample_.ImeMode" ) ));
            this.btnShowExample_.Location = ((System.Drawing.Point)( resources.GetObject( "btnShowExample_.Location" ) ));
            this.btnShowExample_.Name = "btnShowExample_";
            this.btnShowExample_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "btnShowExample_.RightToLeft" ) ));
            this.btnShowExample_.Size = ((System.Drawing.Size)( resources.GetObject( "btnShowExample_.Size" ) ));
            this.btnShowExample_.TabIndex = ((int)( resources.GetObject( "btnShowExample_.TabIndex" ) ));
            this.btnShowExample_.Text = resources.GetString( "btnShowExample_.Text" );
            this.btnShowExample_.TextAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnShowExample_.TextAlign" ) ));
            this.btnShowExample_.Visible = ((bool)( resources.GetObject( "btnShowExample_.Visible" ) ));
            this.btnShowExample_.Click += new System.EventHandler( this.btnShowExample__Click );
            // 
            // btnHelp_
            // 
            this.btnHelp_.AccessibleDescription = resources.GetString( "btnHelp_.AccessibleDescription" );
            this.btnHelp_.AccessibleName = resources.GetString( "btnHelp_.AccessibleName" );
            this.btnHelp_.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "btnHelp_.Anchor" ) ));
            this.btnHelp_.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "btnHelp_.BackgroundImage" ) ));
            this.btnHelp_.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "btnHelp_.Dock" ) ));
            this.btnHelp_.Enabled = ((bool)( resources.GetObject( "btnHelp_.Enabled" ) ));
            this.btnHelp_.FlatStyle = ((System.Windows.Forms.FlatStyle)( resources.GetObject( "btnHelp_.FlatStyle" ) ));
            this.btnHelp_.Font = ((System.Drawing.Font)( resources.GetObject( "btnHelp_.Font" ) ));
            this.btnHelp_.Image = ((System.Drawing.Image)( resources.GetObject( "btnHelp_.Image" ) ));
            this.btnHelp_.ImageAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnHelp_.ImageAlign" ) ));
            this.btnHelp_.ImageIndex = ((int)( resources.GetObject( "btnHelp_.ImageIndex" ) ));
            this.btnHelp_.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "btnHelp_.ImeMode" ) ));
            this.btnHelp_.Location = ((System.Drawing.Point)( resources.GetObject( "btnHelp_.Location" ) ));
            this.btnHelp_.Name = "btnHelp_";
            this.btnHelp_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "btnHelp_.RightToLeft" ) ));
            this.btnHelp_.Size = ((System.Drawing.Size)( resources.GetObject( "btnHelp_.Size" ) ));
            this.btnHelp_.TabIndex = ((int)( resources.GetObject( "btnHelp_.TabIndex" ) ));
            this.btnHelp_.Text = resources.GetString( "btnHelp_.Text" );
            this.btnHelp_.TextAlign = ((System.Drawing.ContentAlignment)( resources.GetObject( "btnHelp_.TextAlign" ) ));
            this.btnHelp_.Visible = ((bool)( resources.GetObject( "btnHelp_.Visible" ) ));
            this.btnHelp_.Click += new System.EventHandler( this.btnHelp__Click );
            // 
            // textBoxFilterExpression
            // 
            this.textBoxFilterExpression.AccessibleDescription = resources.GetString( "textBoxFilterExpression.AccessibleDescription" );
            this.textBoxFilterExpression.AccessibleName = resources.GetString( "textBoxFilterExpression.AccessibleName" );
            this.textBoxFilterExpression.Anchor = ((System.Windows.Forms.AnchorStyles)( resources.GetObject( "textBoxFilterExpression.Anchor" ) ));
            this.textBoxFilterExpression.AutoSize = ((bool)( resources.GetObject( "textBoxFilterExpression.AutoSize" ) ));
            this.textBoxFilterExpression.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "textBoxFilterExpression.BackgroundImage" ) ));
            this.textBoxFilterExpression.Dock = ((System.Windows.Forms.DockStyle)( resources.GetObject( "textBoxFilterExpression.Dock" ) ));
            this.textBoxFilterExpression.Enabled = ((bool)( resources.GetObject( "textBoxFilterExpression.Enabled" ) ));
            this.textBoxFilterExpression.Font = ((System.Drawing.Font)( resources.GetObject( "textBoxFilterExpression.Font" ) ));
            this.textBoxFilterExpression.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "textBoxFilterExpression.ImeMode" ) ));
            this.textBoxFilterExpression.Location = ((System.Drawing.Point)( resources.GetObject( "textBoxFilterExpression.Location" ) ));
            this.textBoxFilterExpression.MaxLength = ((int)( resources.GetObject( "textBoxFilterExpression.MaxLength" ) ));
            this.textBoxFilterExpression.Multiline = ((bool)( resources.GetObject( "textBoxFilterExpression.Multiline" ) ));
            this.textBoxFilterExpression.Name = "textBoxFilterExpression";
            this.textBoxFilterExpression.PasswordChar = ((char)( resources.GetObject( "textBoxFilterExpression.PasswordChar" ) ));
            this.textBoxFilterExpression.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "textBoxFilterExpression.RightToLeft" ) ));
            this.textBoxFilterExpression.ScrollBars = ((System.Windows.Forms.ScrollBars)( resources.GetObject( "textBoxFilterExpression.ScrollBars" ) ));
            this.textBoxFilterExpression.Size = ((System.Drawing.Size)( resources.GetObject( "textBoxFilterExpression.Size" ) ));
            this.textBoxFilterExpression.TabIndex = ((int)( resources.GetObject( "textBoxFilterExpression.TabIndex" ) ));
            this.textBoxFilterExpression.TabStop = false;
            this.textBoxFilterExpression.Text = resources.GetString( "textBoxFilterExpression.Text" );
            this.textBoxFilterExpression.TextAlign = ((System.Windows.Forms.HorizontalAlignment)( resources.GetObject( "textBoxFilterExpression.TextAlign" ) ));
            this.textBoxFilterExpression.Visible = ((bool)( resources.GetObject( "textBoxFilterExpression.Visible" ) ));
            this.textBoxFilterExpression.WordWrap = ((bool)( resources.GetObject( "textBoxFilterExpression.WordWrap" ) ));
            // 
            // cmRowHeader_
            // 
            this.cmRowHeader_.MenuItems.AddRange( new System.Windows.Forms.MenuItem[] {
            this.ID_FILTERCTX_DUPLICATE,
            this.ID_FILTERCTX_DELETEROW} );
            this.cmRowHeader_.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "cmRowHeader_.RightToLeft" ) ));
            // 
            // ID_FILTERCTX_DUPLICATE
            // 
            this.ID_FILTERCTX_DUPLICATE.Enabled = ((bool)( resources.GetObject( "ID_FILTERCTX_DUPLICATE.Enabled" ) ));
            this.ID_FILTERCTX_DUPLICATE.Index = 0;
            this.ID_FILTERCTX_DUPLICATE.Shortcut = ((System.Windows.Forms.Shortcut)( resources.GetObject( "ID_FILTERCTX_DUPLICATE.Shortcut" ) ));
            this.ID_FILTERCTX_DUPLICATE.ShowShortcut = ((bool)( resources.GetObject( "ID_FILTERCTX_DUPLICATE.ShowShortcut" ) ));
            this.ID_FILTERCTX_DUPLICATE.Text = resources.GetString( "ID_FILTERCTX_DUPLICATE.Text" );
            this.ID_FILTERCTX_DUPLICATE.Visible = ((bool)( resources.GetObject( "ID_FILTERCTX_DUPLICATE.Visible" ) ));
            this.ID_FILTERCTX_DUPLICATE.Click += new System.EventHandler( this.ID_FILTERCTX_DUPLICATE_Click );
            // 
            // ID_FILTERCTX_DELETEROW
            // 
            this.ID_FILTERCTX_DELETEROW.Enabled = ((bool)( resources.GetObject( "ID_FILTERCTX_DELETEROW.Enabled" ) ));
            this.ID_FILTERCTX_DELETEROW.Index = 1;
            this.ID_FILTERCTX_DELETEROW.Shortcut = ((System.Windows.Forms.Shortcut)( resources.GetObject( "ID_FILTERCTX_DELETEROW.Shortcut" ) ));
            this.ID_FILTERCTX_DELETEROW.ShowShortcut = ((bool)( resources.GetObject( "ID_FILTERCTX_DELETEROW.ShowShortcut" ) ));
            this.ID_FILTERCTX_DELETEROW.Text = resources.GetString( "ID_FILTERCTX_DELETEROW.Text" );
            this.ID_FILTERCTX_DELETEROW.Visible = ((bool)( resources.GetObject( "ID_FILTERCTX_DELETEROW.Visible" ) ));
            this.ID_FILTERCTX_DELETEROW.Click += new System.EventHandler( this.ID_FILTERCTX_DELETEROW_Click );
            // 
            // FilterEditor
            // 
            this.AcceptButton = this.btnOK_;
            this.AccessibleDescription = resources.GetString( "$this.AccessibleDescription" );
            this.AccessibleName = resources.GetString( "$this.AccessibleName" );
            this.AutoScaleBaseSize = ((System.Drawing.Size)( resources.GetObject( "$this.AutoScaleBaseSize" ) ));
            this.AutoScroll = ((bool)( resources.GetObject( "$this.AutoScroll" ) ));
            this.AutoScrollMargin = ((System.Drawing.Size)( resources.GetObject( "$this.AutoScrollMargin" ) ));
            this.AutoScrollMinSize = ((System.Drawing.Size)( resources.GetObject( "$this.AutoScrollMinSize" ) ));
            this.BackgroundImage = ((System.Drawing.Image)( resources.GetObject( "$this.BackgroundImage" ) ));
            this.CancelButton = this.btnCancel_;
            this.ClientSize = ((System.Drawing.Size)( resources.GetObject( "$this.ClientSize" ) ));
            this.Controls.Add( this.textBoxFilterExpression );
            this.Controls.Add( this.editName_ );
            this.Controls.Add( this.btnHelp_ );
            this.Controls.Add( this.btnShowExample_ );
            this.Controls.Add( this.panel1 );
            this.Controls.Add( this.btnOK_ );
            this.Controls.Add( this.btnCancel_ );
            this.Controls.Add( this.labelName_ );
            this.Controls.Add( this.labelFilterDefinition_ );
            this.Enabled = ((bool)( resources.GetObject( "$this.Enabled" ) ));
            this.Font = ((System.Drawing.Font)( resources.GetObject( "$this.Font" ) ));
            this.HelpButton = true;
            this.Icon = ((System.Drawing.Icon)( resources.GetObject( "$this.Icon" ) ));
            this.ImeMode = ((System.Windows.Forms.ImeMode)( resources.GetObject( "$this.ImeMode" ) ));
            this.Location = ((System.Drawing.Point)( resources.GetObject( "$this.Location" ) ));
            this.MaximizeBox = false;
            this.MaximumSize = ((System.Drawing.Size)( resources.GetObject( "$this.MaximumSize" ) ));
            this.MinimizeBox = false;
            this.MinimumSize = ((System.Drawing.Size)( resources.GetObject( "$this.MinimumSize" ) ));
            this.Name = "FilterEditor";
            this.RightToLeft = ((System.Windows.Forms.RightToLeft)( resources.GetObject( "$this.RightToLeft" ) ));
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = ((System.Windows.Forms.FormStartPosition)( resources.GetObject( "$this.StartPosition" ) ));
            this.Text = resources.GetString( "$this.Text" );
            this.panel1.ResumeLayout( false );
            ((System.ComponentModel.ISupportInitialize)( this.gridPreview_ )).EndInit();
            ((System.ComponentModel.ISupportInitialize)( this.gridFilter_ )).EndInit();
            this.ResumeLayout( false );

        }
    }
}
