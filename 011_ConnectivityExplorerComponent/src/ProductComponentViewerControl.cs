/*
 * A user control shows the definition file of an activated product component in an embedded DWF
 * viewer, and the file also holds a data model that builds a component hierarchy from files, a
 * holder for report-wizard settings and a parent/child key type. Activate passes the component's
 * definition file version to PopulateViewer. PopulateViewer handles cloaked files, creates the
 * viewer on first use, then hands off to LoadViewer. LoadViewer picks among empty, checked-out,
 * viewable and not-viewable display states, caching downloaded files in a temp directory per file
 * version until the parent folder changes. ProductDataModel fetches the bill of materials for a
 * set of files, walks it once per parent/child edge using ProductDependency keys, then resolves
 * each component's primary file version in one batch.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Resources;

using Connectivity.Explorer.Document.Controls; 
using Connectivity.Explorer.Document;

using Connectivity.Explorer.Framework;
using System.Xml.XPath;
using Connectivity.Services.Component;
using Connectivity.Common;
using Connectivity.Services.Document;
using ResourceUtil = Connectivity.Explorer.Document.Utilities.ResourceUtil;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Shows the viewable file of a product component.
	/// </summary>
	public class ProductComponentViewerControl : System.Windows.Forms.UserControl, IExplorerControl
	{
        #region Properties

        Connectivity.Explorer.Document.Controls.EllipseLabelControl m_warningLabel;
        System.Windows.Forms.Label m_noViewerLabel;
        System.Windows.Forms.PictureBox m_warningPicture;
        Connectivity.Explorer.Document.Controls.EllipseLabelControl m_viewerFileNameLabel;
        System.Windows.Forms.Label m_fileNamelabel;
        private Button m_viewInWindowButton;
        /// <summary>
        /// Stays null until the first PopulateViewer call creates it. LoadViewer dereferences it
        /// without a check, so LoadViewer must only be reached through PopulateViewer.
        /// </summary>
        private DWFControl m_axCExpressViewerControl;
        private Panel m_viewerPanel;
        private System.Windows.Forms.Label m_viewerVersionLabel;
        /// <summary>
        /// Activate adds each accepted component here, and nothing in this class removes entries.
        /// </summary>
        private ExplorerSelectionContainer m_componentSelectionSet = new ExplorerSelectionContainer();
        private PopupMessageBar m_popupMessageBar;
        private System.ComponentModel.Container components;

        // List of files that are currently displayed in the viewer in this grid.
        // This list will be cleared when the folder constainer the components changes.
        private Hashtable m_tempFiles = new Hashtable();
        /// <summary>
        /// Set once in the constructor. LoadViewer treats an empty value as a failed temp directory
        /// and stops after the empty-selection check.
        /// </summary>
        private string m_tempFilesDir = string.Empty;
        /// <summary>
        /// Full name of the parent folder whose files are cached in m_tempFiles. It starts empty,
        /// so the first real folder always counts as a change.
        /// </summary>
        private string m_curViewerFolder = string.Empty;

        #endregion

        #region Enums

        /// <summary>
        /// Strings to identify tabpage in the control.
        /// </summary>
        private enum TabPageDescriptions
        {
            /// <summary>
            /// Tab page for showing the version grid.
            /// </summary>
            VersionsGrid = 0,

            /// <summary>
            /// Tab page for showing the uses grid.
            /// </summary>
            Uses = 1,

            /// <summary>
            /// Tab page for showing the where used grid.
            /// </summary>
            WhereUsed = 2,

            /// <summary>
            /// Tab page for showing the viewer.
            /// </summary>
            Viewer = 3,
        };

        #endregion

		/// <summary>
		/// Builds the designer layout, resolves the temp viewer directory and prepares the
		/// cloaked-file message bar. The embedded viewer itself is not created here.
		/// </summary>
		public ProductComponentViewerControl()
		{
            InitializeComponent();
            m_tempFilesDir = ViewInWindowCommand.GetTempViewerDirectory();

            // The bar starts hidden and is shown only by PopulateViewer when the file is cloaked.
            // A click opens the longer explanation in a message box.
            m_popupMessageBar = new PopupMessageBar(this);
            m_popupMessageBar.Message = ResourceUtil.GetString("permissionsCloakedFilesShort");
            m_popupMessageBar.Click += new EventHandler(PopupMessageBarControl_Click);
            m_popupMessageBar.ResizeParent = false;

            m_popupMessageBar.Hide();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductComponentViewerControl));
            this.m_warningLabel = new Connectivity.Explorer.Document.Controls.EllipseLabelControl();
            this.m_noViewerLabel = new System.Windows.Forms.Label();
            this.m_warningPicture = new System.Windows.Forms.PictureBox();
            this.m_viewerFileNameLabel = new Connectivity.Explorer.Document.Controls.EllipseLabelControl();
            this.m_fileNamelabel = new System.Windows.Forms.Label();
            this.m_viewInWindowButton = new System.Windows.Forms.Button();
            this.m_viewerPanel = new System.Windows.Forms.Panel();
            this.m_viewerVersionLabel = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.m_warningPicture)).BeginInit();
            this.SuspendLayout();
            // 
            // m_warningLabel
            // 
            resources.ApplyResources(this.m_warningLabel, "m_warningLabel");
            this.m_warningLabel.Name = "m_warningLabel";
            this.m_warningLabel.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
            // 
            // m_noViewerLabel
            // 
            resources.ApplyResources(this.m_noViewerLabel, "m_noViewerLabel");
            this.m_noViewerLabel.Name = "m_noViewerLabel";
            // 
            // m_warningPicture
            // 
            resources.ApplyResources(this.m_warningPicture, "m_warningPicture");
            this.m_warningPicture.Name = "m_warningPicture";
            this.m_warningPicture.TabStop = false;
            // 
            // m_viewerFileNameLabel
            // 
            resources.ApplyResources(this.m_viewerFileNameLabel, "m_viewerFileNameLabel");
            this.m_viewerFileNameLabel.Name = "m_viewerFileNameLabel";
            this.m_viewerFileNameLabel.Trimming = System.Drawing.StringTrimming.EllipsisCharacter;
            // 
            // m_fileNamelabel
            // 
            resources.ApplyResources(this.m_fileNamelabel, "m_fileNamelabel");
            this.m_fileNamelabel.Name = "m_fileNamelabel";
            // 
            // m_viewInWindowButton
            // 
            resources.ApplyResources(this.m_viewInWindowButton, "m_viewInWindowButton");
            this.m_viewInWindowButton.Name = "m_viewInWindowButton";
            this.m_viewInWindowButton.Click += new System.EventHandler(this.m_viewInWindowButton_Click);
            // 
            // m_viewerPanel
            // 
            resources.ApplyResources(this.m_viewerPanel, "m_viewerPanel");
            this.m_viewerPanel.Name = "m_viewerPanel";
            // 
            // m_viewerVersionLabel
            // 
            resources.ApplyResources(this.m_viewerVersionLabel, "m_viewerVersionLabel");
            this.m_viewerVersionLabel.Name = "m_viewerVersionLabel";
            // 
            // ProductComponentViewerControl
            // 
            this.Controls.Add(this.m_noViewerLabel);
            this.Controls.Add(this.m_warningLabel);
            this.Controls.Add(this.m_warningPicture);
            this.Controls.Add(this.m_viewerFileNameLabel);
            this.Controls.Add(this.m_fileNamelabel);
            this.Controls.Add(this.m_viewInWindowButton);
            this.Controls.Add(this.m_viewerPanel);
            this.Controls.Add(this.m_viewerVersionLabel);
            this.Name = "ProductComponentViewerControl";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.m_warningPicture)).EndInit();
            this.ResumeLayout(false);

        }
		#endregion

        /// <summary>
        /// Entry point for showing a file version. It returns early for cloaked files and creates
        /// the DWF control lazily on the first call. Every path that reaches the viewer goes
        /// through LoadViewer, which does the per-file work.
        /// </summary>
        private void PopulateViewer(FileVersion fileVersion)
        {
            // if the file containing the FileVersion is cloaked, show our popup message bar
            // and do not show the viewer
            if (fileVersion != null && fileVersion.File.Cloaked)
            {
                // Returns before LoadViewer, so no viewer or label is updated for a cloaked file.
                ShowPopupMessageBar();
                return;
            }

            // make sure our popup message bar is hidden since the file is not cloaked and we will
            // show the viewer
            HidePopupMessageBar();

            // The first call builds and configures the viewer control. Later calls reuse it and
            // only reload the file.
            if (m_axCExpressViewerControl == null)
            {
                ResourceManager rm = new ResourceManager(typeof(FileViewControl));

                m_axCExpressViewerControl = new DWFControl();
                                
                // Add the new control to the form
                this.Controls.Add(m_axCExpressViewerControl);
                // The viewer is created after the control is added to Controls, and before its
                // layout and source properties are set.
                m_axCExpressViewerControl.CreateViewer(false);

                // CExpressViewerControl_1
                this.m_axCExpressViewerControl.Anchor = ((AnchorStyles.Top | AnchorStyles.Bottom)
                    | AnchorStyles.Left)
                    | AnchorStyles.Right;
                // Location and size are copied from m_viewerPanel, so the viewer sits over the
                // panel area and stretches with it through the four-way anchor.
                this.m_axCExpressViewerControl.Location = this.m_viewerPanel.Location;
                this.m_axCExpressViewerControl.Name = "m_axCExpressViewerControl";
                this.m_axCExpressViewerControl.Size = this.m_viewerPanel.Size;
                this.m_axCExpressViewerControl.SourceFile = "";
                this.m_axCExpressViewerControl.TabIndex = 0;
                // Hidden until LoadViewer gives it a source file it can display.
                this.m_axCExpressViewerControl.Visible = false;
                this.m_noViewerLabel.Visible = false;
                this.m_warningPicture.Visible = false;

                // If no viewer is installed, the version label shows that fact and the button
                // switches to the open-with-viewer text. Otherwise the label is preloaded with the
                // checked-out message, which LoadViewer reveals later for a checked-out working
                // version.
                if (!m_axCExpressViewerControl.IsDWFViewerInstalled)
                {
                    this.m_viewerVersionLabel.Visible = true;
                    this.m_viewerVersionLabel.Text = ResourceUtil.GetString("DWFViewerNotInstalled");
                    DisplayOpenWithViewer(true);
                }
                else
                {
                    this.m_viewerVersionLabel.Visible = false;
                    this.m_viewerVersionLabel.Text = ResourceUtil.GetString("cannotViewCheckedOut");
                }

                // Both branches end in LoadViewer. The difference is only whether the control had
                // to be built first.
                LoadViewer(fileVersion);
            }
            else
            {
                LoadViewer(fileVersion);
            }
        }

        /// <summary>
        /// Chooses the display state for one file version. A null argument gives the empty state. A
        /// checked-out version newer than the last check-in gives the checked-out message. A
        /// viewable version is downloaded to the temp cache if needed and shown. Anything else
        /// gives the unable-to-view state.
        /// </summary>
        private void LoadViewer(object fv)
        {
            // Null means nothing to show: the viewer is cleared, the empty-list message appears
            // and the view-in-window button is disabled.
            if (fv == null)
            {
                m_axCExpressViewerControl.Visible = false;
                m_axCExpressViewerControl.SourceFile = "";

                m_noViewerLabel.Visible = true;
                m_noViewerLabel.Text = CompUtilities.ResourceUtil.GetString("emptyAssociatedFilesGridMessage");

                m_fileNamelabel.Visible = false;
                
                m_viewerFileNameLabel.Text = string.Empty;

                m_viewInWindowButton.Enabled = false;

                return;
            }

            FileVersion fileVersion = (FileVersion)fv;

            // temporary file directory would be empty if there is an error in creating or
            // accessing the temporary directory.
            if (m_tempFilesDir == string.Empty)
                return;

            // Only the first parent folder is used to decide whether the cache belongs to the
            // current folder, and the list must hold at least one entry.
            Folder folder = fileVersion.File.ParentFolders[0];

            // On a folder change, every cached temp file is deleted and the cache is emptied.
            // Delete failures are swallowed, so a locked file just stays on disk.
            if (folder.FullName != m_curViewerFolder)
            {				
                // Clear the temp files because the parent folder changed.
                foreach ( string sTempFile in m_tempFiles.Values)
                {
                    try
                    {
                        System.IO.File.Delete(sTempFile);
                    }
                    catch (Exception)
                    {
                        // If we can't delete the file move on.
                    }
                }
            
                m_tempFiles.Clear();
                m_curViewerFolder = folder.FullName;
            }

            // The warning text and icon are reset so that a warning from the previous file never
            // carries over.
            m_warningLabel.Text = string.Empty;
            m_warningPicture.Visible = false;     

            m_fileNamelabel.Visible = true;
            // The file-name caption uses a bold form of the system icon title font when one is
            // available. Otherwise it keeps its designer font.
            Font boldFont = Connectivity.Common.SystemFonts.IconTitleFont;
            if(boldFont != null)
                m_fileNamelabel.Font = new Font(boldFont, boldFont.Style | FontStyle.Bold);
            
            m_viewInWindowButton.Enabled = true;
            // Preset here so that any later branch that shows m_noViewerLabel displays the
            // unable-to-view text rather than the empty-list text.
            m_noViewerLabel.Text = CompUtilities.ResourceUtil.GetString("unableToViewSelectedComponent");
            m_viewerFileNameLabel.Text = fileVersion.Name;

            // With no viewer installed, only the labels above are updated. PopulateViewer has
            // already switched the button to open-with-viewer mode.
            if (!m_axCExpressViewerControl.IsDWFViewerInstalled)
                return;

            // Put busy cursor up while we are loading the viewer.
            Cursor saveCursor = ExplorerApp.Application.Cursor;
            // The wait cursor is restored in the finally block, which also covers the early
            // returns inside the try.
            ExplorerApp.Application.Cursor = Cursors.WaitCursor;

            try
            {
                FileVersion viewableFileVersion;
                // This case is a working version newer than the newest check-in. For example, with
                // MaxCheckedInVersionNumber 4, version 5 takes this branch, while version 4 or
                // lower goes on to the viewable check.
                if (fileVersion.File.CheckedOut && fileVersion.VersionNumber > fileVersion.File.MaxCheckedInVersionNumber)
                {
                    // for a checked out file, we only want to see viewable
                    // if it is a past version (not the most recent checked in version)
                    m_axCExpressViewerControl.Visible = false;
                    m_axCExpressViewerControl.SourceFile = "";
            
                    m_noViewerLabel.Visible = false;
                    // Reveals the checked-out text that PopulateViewer placed in this label when
                    // the viewer was found installed.
                    m_viewerVersionLabel.Visible = true;

                    DisplayOpenWithViewer(true);
                    return;
                }
                else if(DWFControl.IsFileVersionViewable(fileVersion, out viewableFileVersion))
                {
                    // A non-empty warning is shown beside the viewer, but it does not stop the
                    // file from loading.
                    string versionWarningText = DWFControl.CheckFileForWarnings(fileVersion);
            
                    if (versionWarningText != string.Empty)
                    {
                        m_warningLabel.Text = versionWarningText;
                        m_warningPicture.Visible = true;
                    }

                    // This path generation needs to match that in BomView in Explorer.Admin.
                    string filename = viewableFileVersion.VersionId + viewableFileVersion.Name;

                    // The cache is keyed by the viewable file version object, and the path is
                    // stored the first time that version is met. The file name joins the version
                    // id and the name, so id 120 and name part.dwf give 120part.dwf inside
                    // m_tempFilesDir.
                    if(m_tempFiles[viewableFileVersion] == null)
                    {
                        m_tempFiles[viewableFileVersion] = m_tempFilesDir + filename;
                    }

                    string sFile = m_tempFiles[viewableFileVersion] as string;

                    // The download happens only when the cached path is missing on disk, so going
                    // back to a file in the same folder reuses the earlier copy.
                    if (!System.IO.File.Exists(sFile))
                    {
                        try
                        {
                            // Downloads into the temp directory under the same name that was
                            // cached above, so that sFile points at the result.
                            viewableFileVersion.DownloadFileVersion(m_tempFilesDir, filename, new MultiSiteSyncProvider(null, true));
                        }
                        catch (MultiSyncException)
                        {
                            // If the sync fails, the viewer is cleared, the unable-to-view message
                            // is shown and the button stays in view-in-window mode.
                            m_axCExpressViewerControl.Visible = false;
                            m_axCExpressViewerControl.SourceFile = "";

                            m_noViewerLabel.Visible = true;
                            m_viewerVersionLabel.Visible = false;
                            
                            // Updates the view command's state with a false flag, the same as the
                            // not-viewable branch below.
                            CompViewCommand cmd = new CompViewCommand();
                            ExplorerCommand.CommandState state = new ExplorerCommand.CommandState();
                            cmd.Update(ref state, false);
                            DisplayOpenWithViewer(false);
                            return;
                        }
                    }
                    
                    // The source is set before the control is made visible, so it does not appear
                    // with the previous file.
                    m_axCExpressViewerControl.SourceFile = sFile;
                    m_axCExpressViewerControl.Visible = true;

                    m_noViewerLabel.Visible = false;
                    m_viewerVersionLabel.Visible = false;
                    // False hides the placeholder panel and labels the button for viewing in a
                    // separate window.
                    DisplayOpenWithViewer(false);
                }
                else
                {
                    // File is not viewable.
                    m_axCExpressViewerControl.Visible = false;
                    // This branch is for a version the viewer cannot handle. The viewer is cleared
                    // and the unable-to-view message is shown.
                    m_axCExpressViewerControl.SourceFile = "";
            
                    m_noViewerLabel.Visible = true;
                    m_viewerVersionLabel.Visible = false;

                    // Disable viewInWindow button too because we can't view this file.
                    CompViewCommand cmd = new CompViewCommand();
                    ExplorerCommand.CommandState state = new ExplorerCommand.CommandState();
                    cmd.Update(ref state, false);
                    // True shows the placeholder panel and offers opening the file with an
                    // external viewer instead.
                    DisplayOpenWithViewer(true);
                }
            }
            finally
            {
                // Remove busy cursor
                ExplorerApp.Application.Cursor = saveCursor;
            }
        }

        /// <summary>
        /// Show and Hide are called only when the visibility would actually change.
        /// </summary>
        private void ShowPopupMessageBar()
        {
            if (!m_popupMessageBar.Visible)
                m_popupMessageBar.Show();
        }

        private void HidePopupMessageBar()
        {
            if (m_popupMessageBar.Visible)
                m_popupMessageBar.Hide();
        }

        /// <summary>
        /// True means the embedded viewer is not showing the file, so the panel placeholder appears
        /// and the button offers an external viewer. False hides the panel and offers a separate
        /// window.
        /// </summary>
        private void DisplayOpenWithViewer(bool visible)
        {
            m_viewerPanel.Visible = visible;
            if (visible)
            {
                m_viewInWindowButton.Text = ResourceUtil.GetString("openWithViewerBtnText");
            }
            else
            {
                m_viewInWindowButton.Text = ResourceUtil.GetString("viewInWindowBtnText");
            }
        }

        /// <summary>
        /// The bar shows only a short message, and clicking it shows the full cloaked-file
        /// explanation.
        /// </summary>
        private void PopupMessageBarControl_Click(object sender, EventArgs e)
        {
             CommonMessageBox.Show(ResourceUtil.GetString("permissionsCloakedFiles"), ExplorerApp.Application.Title, ButtonType.Ok);
        }

		#region IExplorerControl Members
        /// <summary>
        /// The control serves as its own hosted control.
        /// </summary>
        public Control Control
        {
            get { return this; }
        }

        /// <summary>
        /// Anything that is not a ProductComponent, or that has no PrimaryFileVersion, is ignored.
        /// Note that the gate checks PrimaryFileVersion while the viewer is given
        /// DefinitionFileVersion, which can still be null and then yields the empty state.
        /// </summary>
        public void Activate(IExplorerObject activatedObject)
        {
            ProductComponent component = activatedObject as ProductComponent;

            // be sure that component is valid
            if (component != null && component.PrimaryFileVersion != null)
            {
                m_componentSelectionSet.Add(component, false);

                // Display proper viewer.
                PopulateViewer(component.DefinitionFileVersion);
            }
        }

        /// <summary>
        /// No cleanup happens on deactivation, so the viewer, the temp cache and the selection set
        /// keep their contents.
        /// </summary>
        public void Deactivate()
        {
        }

        public ExplorerSelectionSet SelectionSet
        {
            get { return m_componentSelectionSet; }
        }

        /// <summary>
        /// This control provides no selection provider, customizer or command providers, and
        /// returns null for each.
        /// </summary>
        public ISelectionProvider SelectionProvider
        {
            get { return null; }
        }

        public void SetSelection(IExplorerObject selection, SetSelectionCallback callback)
        {
        }

        public ICustomizer Customizer
        {
            get { return null; }
        }

        public CommandProviderSet CommandProviders
        {
            get { return null; }
        }
        #endregion

        /// <summary>
        /// The same command runs whichever text the button shows.
        /// </summary>
        private void m_viewInWindowButton_Click(object sender, EventArgs e)
        {	
            CompViewInWindowCommand viewWindowCmd = new CompViewInWindowCommand();
            viewWindowCmd.Execute();
        }
    }

    /// <summary>
    /// Encapsulates implementation of IExplorerDataModel for the product component view.
    /// </summary>
    public class ProductDataModel : IExplorerDataModel
    {
        #region PropertyDefinition Helper's

        /// <summary>
        /// Records whether the shared definition list has been loaded. RefreshProperties sets it,
        /// and that includes the call made by every constructor.
        /// </summary>
        static private bool m_allPropertyDefinitionListInitialized = false;
        static private PropertyDefinitions m_allPropertyDefinitionList = new PropertyDefinitions();

        /// <summary>
        /// The change event is subscribed only while the flag is still false, so that path runs at
        /// most once. The list is then loaded, and the shared list is returned whether it is new or
        /// already cached.
        /// </summary>
        public static PropertyDefinitions AllPropertyDefinitions
        {
            get
            {
                if (!m_allPropertyDefinitionListInitialized)
                {
                    ComponentPropertyManagementController.ComponentPropertiesChanged += new
                        ComponentPropertyManagementController.ComponentPropertiesChangedDelegate(PropertyManagementDialog_ComponentPropertiesChanged);
                    RefreshProperties();
                }

                return m_allPropertyDefinitionList;
            }
        }

        /// <summary>
        /// Reloads the shared definitions whenever the component properties change.
        /// </summary>
        static private void PropertyManagementDialog_ComponentPropertiesChanged(object sender)
        {
            RefreshProperties();
        }

        /// <summary>
        /// Builds a fresh list from the server definitions and adds computed helper properties.
        /// Each date-time definition gains date-only and time-only variants. One specific key gains
        /// a type-icon property. Three fixed component properties are appended at the end.
        /// </summary>
        static public PropertyDefinitions GetPropertyDefinitionList()
        {
            PropertyDefinitions propDefs = new PropertyDefinitions();
            
            ArrayList defList = Components.GetAllPropertyDefinitionsExtended();

            foreach (Connectivity.Services.Component.Component.Property.Definition prop in defList)
            {
                string key = prop.Key;

                PropertyDefinition propDef = new PropertyDefinition(prop.Id, key, prop.DisplayName, prop.DataType);
                propDef.ValueList = prop.ValueList;
                propDefs.Add(propDef);

                // Create a custom property for the date from this date and time property
                if (propDef.DataType.ToLower() == "datetime")
                {
                    // The base date-time property is formatted with "g", while its derived
                    // variants below use "d" and "t".
                    propDef.FormatString = "g";
                    // The derived ids are offset below the server id. For id 42, the date-only id
                    // is -99958 and the time-only id is -199958, with keys ending in !dateonly and
                    // !timeonly.
                    long customId = -100000 + propDef.Id;
                    string key2 = propDef.Key + "!dateonly";
                    PropertyDefinition dateOnlyDef = new PropertyDefinition(customId, key2, CompUtilities.ResourceUtil.Format("dateOnlyCustomProperty", propDef.Name), "DateTime");
                    dateOnlyDef.Source = PropertyDefinition.PropertyDefinitionSource.ComputedPropertyFromRead;
                    dateOnlyDef.FormatString = "d";
                    dateOnlyDef.BaseProperty = propDef;
                    propDefs.Add(dateOnlyDef);

                    // Create a custom property for the time from this date and time property
                    long customId2 = -200000 + propDef.Id;
                    string key3 = propDef.Key + "!timeonly";
                    PropertyDefinition timeOnlyDef = new PropertyDefinition(customId2, key3, CompUtilities.ResourceUtil.Format("timeOnlyCustomProperty", propDef.Name), "DateTime");
                    timeOnlyDef.Source = PropertyDefinition.PropertyDefinitionSource.ComputedPropertyFromRead;
                    timeOnlyDef.FormatString = "t";
                    timeOnlyDef.BaseProperty = propDef;
                    propDefs.Add(timeOnlyDef);
                }

                // Only for this exact key, a computed type-icon property with id 0 is added, based
                // on the matching definition.
                if (propDef.Key == "Component!3!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!nvarchar")
                {
                    long customeId3 = 0;
                    string key4 = "TypeIcon!F154D58F-1252-43f5-A3EF-5390DDAB4F4F!string";
                    PropertyDefinition typeIconDef = new PropertyDefinition(customeId3, key4, CompUtilities.ResourceUtil.Format("iconTypeCustomProperty", propDef.Name), "string");
                    typeIconDef.Source = PropertyDefinition.PropertyDefinitionSource.ComputedPropertyFromRead;
                    typeIconDef.BaseProperty = propDef;
                    propDefs.Add(typeIconDef);
                }
            }

            // add component properties not stored in property field
            PropertyDefinition componentDef;

            // These three properties have id 0 and are computed on read. Quantity is declared as
            // float even though its key ends in string.
            componentDef = new PropertyDefinition(0, "Quantity!E31905A7-D4FF-4981-99AF-1E97276025F9!string", CompUtilities.ResourceUtil.GetString("propDefQuantity"), "float");
            componentDef.Source = PropertyDefinition.PropertyDefinitionSource.ComputedPropertyFromRead;
            propDefs.Add(componentDef);

            componentDef = new PropertyDefinition(0, "FileName!7BAF2BB8-20A6-477e-89FD-FAA29EA9E304!string", CompUtilities.ResourceUtil.GetString("propDefFileName"), "string");
            componentDef.Source = PropertyDefinition.PropertyDefinitionSource.ComputedPropertyFromRead;
            propDefs.Add(componentDef);

            componentDef = new PropertyDefinition(0, "CompStatus!914B7AD0-3534-41cb-BACF-56D085A5F9D9!string", CompUtilities.ResourceUtil.GetString("propDefStatus"), "string");
            componentDef.Source = PropertyDefinition.PropertyDefinitionSource.ComputedPropertyFromRead;
            propDefs.Add(componentDef);

            return propDefs;
        }

        /// <summary>
        /// Replaces the shared list with a new instance. Code still holding the old reference keeps
        /// the old contents.
        /// </summary>
        static private void RefreshProperties()
        {
            m_allPropertyDefinitionListInitialized = true;
            m_allPropertyDefinitionList = GetPropertyDefinitionList();
        }
        #endregion

        #region Constructor's and Data

        /// <summary>
        /// Constructs an instance of ProductDataModel from a folder of files.
        /// The folder's files are retrieved with hidden files visible depending on a user setting.
        /// </summary>
        /// <param name="folder">The folder to find files in the folder and its subfolders.</param>
        public ProductDataModel(Folder folder)
        {
            // Whether hidden files are included depends on the current user setting.
            ArrayList files = folder.GetFiles(HiddenFilesVisibility.Setting);
            ConstructorHelper(files);
        }

        /// <summary>
        /// Constructs an instance of ProductDataModel from a collection of Files.
        /// </summary>
        /// <param name="files"></param>
        public ProductDataModel(ArrayList files)
        {
            ConstructorHelper(files);
        }
        #endregion

        #region IExplorerDataModel Members

        /// <summary>
        /// Triggers the retrieval of data.
        /// </summary>
        public void Refresh()
        {
            // no implementation
        }
        #endregion

        #region Exposed methods for view

        /// <summary>
        /// Collection of ProductComponents being managed by this.
        /// </summary>
        public IEnumerable ProductComponents 
        {
            get 
            {
                return m_hashIdToProductComponent.Values;
            }
        }

        /// <summary>
        /// Collection of ProductComponents that are at the root level of the hierarchy
        /// being managed by this.
        /// </summary>
        public IEnumerable RootComponents
        {
            get
            {
                return m_rootComponentList;
            }
        }

        /// <summary>
        /// Get the ProductComponent instance given the components id.
        /// </summary>
        /// <param name="id">The id of the componnet to retrieve.</param>
        /// <returns>ProductComponent</returns>
        public ProductComponent GetComponentById(long id)
        {
            if (m_hashIdToProductComponent.Contains(id))
            {
                return m_hashIdToProductComponent[id] as ProductComponent;
            }
            return null;
        }

        #endregion

        #region Private methods and helper's

        /// <summary>
        /// Reloads property definitions, then collects the current FileVersion id of each file. The
        /// top-level BOM for those ids is fetched, each root and everything under it is registered,
        /// and primary file versions are filled in last.
        /// </summary>
        private void ConstructorHelper(ArrayList files)
        {
            RefreshProperties();

            // One slot per file, and each item in files must be a File for the foreach cast to
            // succeed.
            long[] fileVersionIds = new long[files.Count];

            int i = 0;
            foreach(Connectivity.Services.Document.File file in files)
            {
                fileVersionIds[i++] = file.FileVersion.Id;
            }

            ArrayList topLevelProductComponents = Components.GetComponentBOMByFileVersionIds(fileVersionIds);

            // Populate our hash table.
            Hashtable hashAddedProductDependency = new Hashtable();
            // Roots are kept in the order they are returned. The relationship set is shared across
            // all roots, so an edge reached from two roots is walked only once.
            foreach (ProductComponent prodComp in topLevelProductComponents)
            {
                m_rootComponentList.Add(prodComp);
                AddWithChildren(prodComp, hashAddedProductDependency);
            }

            UpdateFileVersionsForProductComponents();
        }

        /// <summary>
        /// Groups the registered components by FileVersionId, fetches all those versions in one
        /// call and assigns each to every component that shares its id. For example, components A
        /// and B with id 7 and C with id 9 give keys {7, 9}, one request, and A and B both receive
        /// version 7.
        /// </summary>
        private void UpdateFileVersionsForProductComponents()
        {
            Hashtable hashIdToProductComponents = new Hashtable();

            // With no components, it returns before building an empty id array or making a fetch.
            if (m_hashIdToProductComponent.Count == 0)
                return;

            // Populate our temp hash so that we can grab the fileversion ids.
            foreach (ProductComponent prodComp in m_hashIdToProductComponent.Values)
            {
                if (!hashIdToProductComponents.Contains(prodComp.FileVersionId))
                {
                    ArrayList arr = new ArrayList();
                    arr.Add(prodComp);
                    hashIdToProductComponents.Add(prodComp.FileVersionId, arr);
                }
                else
                {
                    ArrayList arr = hashIdToProductComponents[prodComp.FileVersionId] as ArrayList;
                    arr.Add(prodComp);
                }

            }

            long[] arrayOfLongs = new long[hashIdToProductComponents.Count];
            int i = 0;
            foreach (long l in hashIdToProductComponents.Keys)
            {
                arrayOfLongs[i++] = l;
            }

            ArrayList fileVersions = Connectivity.Explorer.Document.FileVersions.GetFileVersionsByIDs(arrayOfLongs);

            foreach (FileVersion fileVersion in fileVersions)
            {
                ArrayList arrProdComps = hashIdToProductComponents[fileVersion.Id] as ArrayList;
                // Any returned version whose id is not in the map is skipped.
                if (arrProdComps != null)
                {
                    foreach (ProductComponent prodComp in arrProdComps)
                    {
                        prodComp.PrimaryFileVersion = fileVersion;
                    }
                }
            }
        }

        // This entry point is the toplevel, meaning, we need add all the master instances.
        private void AddWithChildren(ProductComponent productComponent, Hashtable hashAddedRelationships)
        {

            // Registers each component once by id and wires its parent lookup. It then recurses
            // into children and component definitions, guarded by a parent/child edge set, so each
            // edge is followed once. A component reached through two parents is walked twice but
            // registered only once.
            if (!m_hashIdToProductComponent.Contains(productComponent.Id))
            {
                m_hashIdToProductComponent.Add(productComponent.Id, productComponent);

                // Set the delegate so that we will be notify when a parent list is needed.
                productComponent.GetParentsHandler = new ProductComponent.GetParentsDelegate(GetParentsHandler);
            }

            foreach (ProductComponent prodChild in productComponent.Children)
            {
                ProductDependency prodRel = new ProductDependency(productComponent.Id, prodChild.Id);
                // Guarding by edge rather than by component stops repeats and cycles while still
                // exploring each distinct link once.
                if (!hashAddedRelationships.Contains(prodRel))
                {
                    hashAddedRelationships.Add(prodRel, 0);
                    AddWithChildren(prodChild, hashAddedRelationships);
                }
            }

            foreach (ProductComponent prodHome in productComponent.ComponentDefinitions)
            {
                ProductDependency prodRel = new ProductDependency(productComponent.Id, prodHome.Id);
                if (!hashAddedRelationships.Contains(prodRel))
                {
                    hashAddedRelationships.Add(prodRel, 0);
                    AddWithChildren(prodHome, hashAddedRelationships);
                }
            }
        }

        /// <summary>
        /// Keeps the instance already in the map when there is one, or adds the given instance
        /// otherwise. Parents are then attached to the instance the model hands out.
        /// </summary>
        private void GetComponentParentsPostProcessHandler(ProductComponent prodComp, ArrayList parentList, Hashtable hashIdToProductComponent)
        {
            ProductComponent productComponent;

            if (m_hashIdToProductComponent.Contains(prodComp.Id))
            {
                productComponent = m_hashIdToProductComponent[prodComp.Id] as ProductComponent;
            }
            else
            {
                m_hashIdToProductComponent[prodComp.Id] = prodComp;
                productComponent = prodComp;
            }

            productComponent.SetParents(parentList);
        }

        /// <summary>
        /// This function is called when a productComponent's parents are needed.
        /// We will delegate to the utillity's method.
        /// </summary>
        /// <param name="productComponent"></param>
        private void GetParentsHandler(ProductComponent productComponent)
        {
            // The parent lookup goes through a utility, which gets the shared id map and calls
            // back into GetComponentParentsPostProcessHandler with the results.
            ProductComponentUtils.GetComponentParentsUtil util = new ProductComponentUtils.GetComponentParentsUtil();
            util.GetComponentParentsPostProcessHandler = new ProductComponentUtils.GetComponentParentsUtil.GetComponentParentsPostProcessDelegate(GetComponentParentsPostProcessHandler);
            util.GetComponentParents(productComponent, m_hashIdToProductComponent);
        }

        #endregion

        #region Methods Needed for Controller, but need refactoring

        /// <summary>
        /// Returns null in every case.
        /// </summary>
        public string GetXmlDom()
        {
            return null;
        }
        #endregion

        /// <summary>
        /// Maps component id to its single ProductComponent instance. AddWithChildren and the
        /// parent post-processing add to it, and ProductComponents and GetComponentById read it.
        /// </summary>
        Hashtable m_hashIdToProductComponent = new Hashtable();
        /// <summary>
        /// Only the top-level components, in the order the BOM returned them.
        /// </summary>
        ArrayList m_rootComponentList = new ArrayList();
    }

    /// <summary>
    /// Holds the settings a report wizard collects for one product component: the template file and
    /// properties, sorting and filter conditions. The component is fixed at construction, and the
    /// rest can be set afterwards.
    /// </summary>
    public class ReportWizardDataModel
    {
        public ReportWizardDataModel(ProductComponent component)
        {
            // from a component, which has a fileversion, we can generate all of the needed information
            // parameters deviate from that of normal report object.  Loss of fileVersionId m_componentRef
            // and presence of template property set.  

            m_component = component;
        }

        #region Public Methods

        public Template LastTemplate
        {
            get { return m_mostRecentTemplate; }
            set { m_mostRecentTemplate = value; }
        }

        public ProductComponent Component
        {
            get { return m_component; }
        }

        public Connectivity.Services.Document.File TemplateFile
        {
            get { return m_templateFile; }
            set { m_templateFile = value; }
        }

        /// <summary>
        /// The template properties associated with the report
        /// </summary>
        public Connectivity.Services.Reporting.ReportTemplateProperties TemplateProperties
        {
            get { return m_templateProperties; }
            set { m_templateProperties = value; }
        }

        /// <summary>
        /// Name of the property to sort on
        /// </summary>
        public string SortPropertyName
        {
            get { return m_sortPropertyName; }
            set { m_sortPropertyName = value; }
        }

        /// <summary>
        /// True if sort ascending, False if descending
        /// </summary>
        public bool IsAscending
        {
            get { return m_isAscending; }
            set { m_isAscending = value; }
        }

        public SearchCondition[] FilterSearchConditions
        {
            get { return m_filterSearchConditions; }
            set { m_filterSearchConditions = value; }
        }

        /// <summary>
        /// Returns null when no template properties are set or they have no input properties.
        /// </summary>
        public Connectivity.Services.Reporting.InputTemplateProperty[] GetInputProperties()
        {
            if (m_templateProperties != null
                && m_templateProperties.InputProperties != null)
                return m_templateProperties.InputProperties;

            return null;
        }

        /// <summary>
        /// Collects the Select names and then the Detail names, keeping any duplicates. Returns
        /// null rather than an empty array when nothing is found.
        /// </summary>
        public string[] GetAllNonInputPropertyNames()
        {
            ArrayList names = new ArrayList();

            if (m_templateProperties != null)
            {
                if (m_templateProperties.SelectProperties != null)
                {
                    foreach (Connectivity.Services.Reporting.ReportTemplateProperty prop
                        in m_templateProperties.SelectProperties)
                    {
                        names.Add(prop.Name);
                    }
                }
                if (m_templateProperties.DetailProperties != null)
                {
                    foreach (Connectivity.Services.Reporting.ReportTemplateProperty prop
                        in m_templateProperties.DetailProperties)
                    {
                        names.Add(prop.Name);
                    }
                }
            }

            if (names.Count > 0)
                return names.ToArray (typeof (string)) as string[];

            return null;
        }

        #endregion

        private ProductComponent m_component;
        private Connectivity.Services.Document.File m_templateFile;
        private SearchCondition[] m_filterSearchConditions;
        private Connectivity.Services.Reporting.ReportTemplateProperties m_templateProperties;
        /// <summary>
        /// Defaults are no sort property and ascending order.
        /// </summary>
        private string m_sortPropertyName = string.Empty;
        private bool m_isAscending = true;
        private Template m_mostRecentTemplate;
    }

    /// <summary>
    /// Key for a directed parent/child edge, used in the relationship set of AddWithChildren. Two
    /// instances are equal only when both ids match in the same order.
    /// </summary>
    public class ProductDependency
    {
        public ProductDependency(long parentId, long childId)
        {
            m_parentId = parentId;
            m_childId = childId;
        }

        /// <summary>
        /// The hash is the product of the two ids, cut to its low 32 bits. For example, (3, 5)
        /// hashes to 15, as does (5, 3), and Equals still tells them apart.
        /// </summary>
        public override int GetHashCode()
        {
            // Not a great hashcode, because the masterid and childid are so closely tied.
            // Match this-will bring trouble and we want to limit it to an Int, because
            // this is what the hastable requires.
            long l = m_parentId * m_childId;
            // Keeps the low 32 bits, and the unchecked cast turns values of 2^31 and above into
            // negative ints. A product of 0x100000005 becomes 5.
            l &= 0xFFFFFFFF;

            return unchecked((int)l);
        }

        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            ProductDependency prodDependency = obj as ProductDependency;
            if (prodDependency == null)
                return false;

            // The order of the ids matters: (1, 2) and (2, 1) are different edges.
            return (m_parentId == prodDependency.m_parentId && m_childId == prodDependency.m_childId);
        }

        #region Data

        private long m_parentId;
        private long m_childId;
        #endregion
    }
}
