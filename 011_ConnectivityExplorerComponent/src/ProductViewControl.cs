/*
 * Shows the assembly structure of one document folder's files as a multi-select tree, through a
 * NoteEnabledTreeDriver that shares this control's selection container. Activating with a
 * DocFolder stores the folder, populates the tree and subscribes to working-folder and data-change
 * events, and Deactivate removes those subscriptions again. Populate rebuilds the tree from a
 * ProductDataModel over the folder's files, saving the focused and selected components first so
 * OnPopulateCompleted can find them again by tree key. A data change that arrives while another
 * view of a MultiViewControl is active only sets NeedsRefresh, and PreShow carries out the
 * deferred refresh. Hot-cell behaviour is looked up per property key in a static handler table,
 * with one key handled built in.
 */
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;

using Connectivity.Common;
using Connectivity.Common.Vault;
using ExplorerApp = Connectivity.Explorer.Framework.ExplorerApp;

using ConnServices = Connectivity.Services.Document;

using Connectivity.Explorer.Document;
using Connectivity.Explorer.Framework;

using DevExpress.XtraTreeList.Nodes;

namespace Connectivity.Explorer.Component
{
	/// <summary>
	/// Contains the ProductViewControl, the control that shows the view of the assembly structure
	/// </summary>
	public class ProductViewControl : System.Windows.Forms.UserControl, IExplorerControl, IHotCellHandler,
        IExplorerControlHelpContextProvider, Connectivity.Explorer.Framework.IMultiViewCompatibleControl{
        /// <summary>
        /// Name the tree driver is created with in Init.
        /// </summary>
        public const string SERVICE_NAME = "Product View TreeList";
        /// <summary>
        /// Property key that the hot-cell methods handle themselves when no handler is registered
        /// for it.
        /// </summary>
        private const string IN_MULTI_DEFS_PROP_KEY = "Component!4!ba2bb64e-24a2-4ca1-9bfe-b73038a9eb1d!bit";
        private DevExpress.XtraTreeList.TreeList  m_treeList;
		private NoteEnabledTreeDriver m_treeListDriver;
        /// <summary>
        /// Selection container shared with the tree driver and exposed both as SelectionSet and as
        /// SelectionProvider.
        /// </summary>
        private ExplorerSelectionContainer m_bomItemSelectionSet = new ExplorerSelectionContainer();
		
		private ProductDataModel m_dataModel = null;
		
		ConnServices.Folder m_folder = null;
		private SelectedItemBar m_selectedItemBar;
        /// <summary>
        /// Focus and selection saved by Populate and restored by OnPopulateCompleted once the tree
        /// is rebuilt.
        /// </summary>
        private ProductComponent m_focusedComponent;
        private ArrayList m_selectedComps;
        /// <summary>
        /// Set when data changes arrive while this control is not the active view; cleared by
        /// Refresh and PreShow.
        /// </summary>
        private bool m_needsRefresh = false;

        /// <summary>
        /// Static, so a handler registered once applies to every ProductViewControl; keyed by
        /// property definition key.
        /// </summary>
        private static Hashtable m_hotCellHandlers = new Hashtable( 10 );

        public static void RegisterHotCellHandler(string propertyKey, IHotCellHandler handler)
        {
            // Registering a second handler for the same key replaces the first.
            m_hotCellHandlers[propertyKey] = handler;
        }

        #region Initialization

        public ProductViewControl() {
			InitializeComponent();
			Init();
		}
		public ProductViewControl( SelectedItemBar selectedItemBar ) {
			// Without a bar, RefreshCurrentWorkingFolder skips every image and label update.
			m_selectedItemBar = selectedItemBar;
			InitializeComponent();
			Init();
		}

		protected override void Dispose( bool disposing ) {
		    if ( disposing ) {
		        // Removes the subscription added in Init; it uses the same handler method so the
		        // delegate removal matches.
		        ComponentPropertyManagementController.ComponentPropertiesChanged -= new ComponentPropertyManagementController.ComponentPropertiesChangedDelegate(PropertyManagementDialog_ComponentPropertiesChanged);
		    }
		    base.Dispose( disposing );
		}

		private void Init() {
			// Objects taken from the selection default to ProductComponent.
			m_bomItemSelectionSet.DefaultType = typeof( ProductComponent );

            m_treeListDriver = new NoteEnabledTreeDriver(m_treeList, SERVICE_NAME );
			m_treeListDriver.SelectionSet = m_bomItemSelectionSet;
			m_treeListDriver.HotCellHandler = this;

			// Selection changes from the driver feed the status bar counts through
			// OnSelectionChanged.
			m_treeListDriver.SelectionChanged += new Connectivity.Explorer.Framework.TreeListDriver.SelectionChangedHandler( OnSelectionChanged );
            // Static event: the subscription holds this control alive until Dispose removes it.
            ComponentPropertyManagementController.ComponentPropertiesChanged += new ComponentPropertyManagementController.ComponentPropertiesChangedDelegate(PropertyManagementDialog_ComponentPropertiesChanged);
        }

        private void PropertyManagementDialog_ComponentPropertiesChanged(object sender)
        {
            // Any change to component properties rebuilds the tree in full, whether or not this
            // control is the active view.
            Populate(true);
        }

        #endregion

        #region Population

        private void AddWithChildrenToView(ProductComponent productComponent, string parentKey) {
		    // Adds the component under parentKey and recurses depth-first, passing the new node's
		    // key as the parent of each child.
		    string curKey = m_treeListDriver.AddObject( productComponent, parentKey, ((IExplorerObject)productComponent).GetImageIndex( ImageType.Normal ) );

		    if ( productComponent.Type == Connectivity.Services.Component.Component.ComponentType.OccurrenceComponent ) {
		        // If this is an occurrence, we can get the definition and access the lower levels
		        // this way, rather then iterate over the occurence's children.
		        ProductComponent definition = productComponent.ComponentDefinition;
		        if ( definition != null ) {
		            foreach ( ProductComponent child in definition.Children ) {
		                AddWithChildrenToView( child, curKey );
		            }
		        }
		    } else {
		        // We'll use the lowest down level, so that we can pick up any
		        // children that were not in the assembly structure, but have
		        // been pointed to as parents.
		        //
		        // This has the added problem of duplicate components at the same
		        // level in the tree, but it's the safest thing to do right now.
		        foreach ( ProductComponent child in productComponent.Children ) {
		            AddWithChildrenToView(child, curKey);
		        }
		    }
		}

		/// <summary>
		/// With refresh false, clearing and reloading are skipped, so only the working-folder
		/// label, Apply, the status bar and the focus restore run.
		/// </summary>
		private void Populate( bool refresh ) {		
			Cursor oldCursor = ExplorerApp.Application.Cursor;
			ExplorerApp.Application.Cursor = Cursors.WaitCursor;
			
			try {
				this.RefreshCurrentWorkingFolder( this, EventArgs.Empty );

                // Save the focused component so the same component can be set to focused again
                m_focusedComponent = m_bomItemSelectionSet.ActiveSelection as ProductComponent;
                // Cloned so later changes to the container's own list during the rebuild do not
                // alter the saved copy.
                m_selectedComps = m_bomItemSelectionSet.Selections.Clone() as ArrayList;

                if ( refresh ) {
                    ProductComponentPropertyProvider propertyProvider = new ProductComponentPropertyProvider( CompUtilities.ResourceUtil.GetString("allComponentFields"), true );

                    m_treeListDriver.SetContext( propertyProvider, null, true );
				
				    // A failure while clearing is ignored so the rebuild still goes ahead.
				    try {
					    m_treeListDriver.ClearObjects();
				    } catch(Exception) {
				    }
				
				    m_treeListDriver.EmptyGridMessage = CompUtilities.ResourceUtil.GetString("ProductViewEmptyGridMessage");
				

				    ArrayList fileList = null;
				    if(m_folder != null) {
					    fileList = m_folder.GetFiles(ConnServices.File.Attributes.None);
				    }
				
				    // An unset folder, or one with no files, leaves the tree empty with the
				    // empty-grid message, and m_dataModel keeps whatever model it held before.
				    if ( fileList != null && fileList.Count > 0 ) {
                        m_dataModel = new ProductDataModel(fileList);

					    foreach ( ProductComponent productComponent in m_dataModel.RootComponents ) {
						    ProductComponentUtils.AddWithChildrenToTreeListDriver( m_treeListDriver, productComponent );
					    }
				    }
                }

                // Apply runs even when refresh is false. The finally block restores the saved
                // cursor even if loading throws.
                m_treeListDriver.Apply();
			} finally {
                ExplorerApp.Application.Cursor = oldCursor;
			}

            // Reached only when loading did not throw, since an exception leaves after the finally
            // block.
            UpdateStatusBar();
            OnPopulateCompleted();
		}

        /// <summary>
        /// Called at the end of populating, this will reset the focus and selection.
        /// </summary>
        private void OnPopulateCompleted()
        {
            // Components are mapped back to nodes by tree key, so one that is no longer in the
            // rebuilt tree is skipped.
            if (m_focusedComponent != null)
            {
                string key = m_treeListDriver.GetTreeKeyFromExplorerObject(m_focusedComponent) ;
                if (key != null)
                {
                    TreeListNode node = m_treeListDriver.GetTreeNodeFromKey(key);
                    if (node != null)
                    {
                        this.m_treeListDriver.SetFocus(node);
                    }
                }
            }
            if (m_selectedComps != null)
            {
                List<TreeListNode> nodesToSelect = new List<TreeListNode>();
                
                foreach (ProductComponent comp in m_selectedComps)
                {
                    string key = m_treeListDriver.GetTreeKeyFromExplorerObject(comp);
                    if (key != null)
                    {
                        TreeListNode node = m_treeListDriver.GetTreeNodeFromKey(key);
                        nodesToSelect.Add(node);
                    }
                }
                if (nodesToSelect.Count > 0)
                {
                    m_treeListDriver.SetSelection(nodesToSelect, null);
                    // Scrolls the first restored node into view.
                    m_treeList.MakeNodeVisible(nodesToSelect[0]);
                }
            }
        }


        #endregion

        /// <summary>
		/// Updates the informations in the status bar. This is counting the 
		/// selected items and displaying the information in the status bar
		/// </summary>
		private void UpdateStatusBar()
		{
			UpdateStatusBar(m_treeListDriver.GetSelectedObjects().Count);		
		}
		
		/// <summary>
		/// Updates the informations in the status bar. Displays how many objects are within the current view
		/// and how many objects are currently selected
		/// </summary>
		private void UpdateStatusBar( int count)
		{
			string	statusText = string.Empty;

			// While the driver is populating, its own message replaces the counts.
			if( m_treeListDriver.IsPopulating) {
				statusText = m_treeListDriver.PopulatingGridMessage;
			} else if( m_treeListDriver.GetObjects().Count == 1 ) {
				statusText = CompUtilities.ResourceUtil.Format( "statusBarPanelComponent", m_treeListDriver.GetObjects().Count, count );
			} else {
                statusText = CompUtilities.ResourceUtil.Format("statusBarPanelComponents", m_treeListDriver.GetObjects().Count, count);
			}
			
			ExplorerApp.Application.ExplorerForm.ExplorerStatusBar.Panels.View.Text = statusText;
		}
		
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductViewControl));
			this.m_treeList = new DevExpress.XtraTreeList.TreeList();
			((System.ComponentModel.ISupportInitialize)(this.m_treeList)).BeginInit();
			this.SuspendLayout();
			// 
			// m_treeList
			// 
			resources.ApplyResources(this.m_treeList, "m_treeList");
			this.m_treeList.Name = "m_treeList";
			this.m_treeList.OptionsBehavior.Editable = false;
			this.m_treeList.OptionsSelection.EnableAppearanceFocusedCell = false;
			this.m_treeList.OptionsSelection.MultiSelect = true;
			this.Controls.Add(this.m_treeList);
			// 
			// ProductViewControl
			// 
			this.Name = "ProductViewControl";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.m_treeList)).EndInit();
			this.ResumeLayout(false);

		}

		#region IExplorerControl Members

        public ExplorerSelectionSet SelectionSet
        {
            get { return m_bomItemSelectionSet; }
        }

        public Control Control
		{
			get
			{
				return this;	
			}
		}

		public void SetSelection( IExplorerObject selection, SetSelectionCallback callback )
		{	
			// Only ProductComponent selections are handled; anything else is ignored, as is a
			// component with no match in the view.
			ProductComponent component = selection as ProductComponent;
		
			if ( component == null ) {
				return;
			}
		
			if ( m_treeListDriver.ContainsObject( component ) ) {
				// The composition bom item is in this view control
				SetSelectedProductComponent( component, callback );
				return;
			}
            // A component that is not in the view as the same object may still be there as another
            // object with the same UID, so the first object whose UID matches is selected.
            ICollection c = m_treeListDriver.GetObjects();

            // This code handles the occurrences, and does the matching based on the UIDs of the children.
            foreach (object obj in c)
            {
                ProductComponent compObj = (ProductComponent)obj;

                if (compObj.UID == component.UID)
                {
                    SetSelectedProductComponent(compObj, callback);
                    break;
                }
            }
		}
        		
		private void SetSelectedProductComponent( ProductComponent productComponent, SetSelectionCallback callback )
		{
			string productComponentKey = m_treeListDriver.GetTreeKeyFromExplorerObject(productComponent);
					
			if(productComponentKey != null) {
				TreeListNode productComponentNode = m_treeListDriver.GetTreeNodeFromKey(productComponentKey);
				m_treeListDriver.SetSelection( productComponentNode, callback );
			}
		}

		private void RefreshCurrentWorkingFolder( Object sender, EventArgs e)
		{
			if( m_folder != null ) {
				// A stored working folder is shown in parentheses, so a stored value Work becomes
				// (Work). A missing or empty one shows the not-set text instead.
				string working = CurrentWorkingFolder.Instance.Retrieve( m_folder.FullName );
			
				if( working != null && working.Length > 0 ) {
					working = "(" + working + ")";
				} else {
					working = CompUtilities.ResourceUtil.GetString("folderViewControlWorkingFolderNotSet");
				}		        
		              	
				if( m_selectedItemBar != null ) {
					int index = ((IExplorerObject)m_folder).GetImageIndex( ImageType.Open );
		
					// A negative image index leaves the bar's current image unchanged.
					if( index >= 0 ) {
						m_selectedItemBar.Image = ExplorerApp.ImageManager.GetImageList( "stock16x16" ).Images[index];
					}
		
					m_selectedItemBar.Label = ((IExplorerTreenode)m_folder).DisplayName;
		
                    // Label2 carries the working-folder text only while the setting is on.
                    if ( ShowWorkingFolderInTitleBar.Setting )
                        m_selectedItemBar.Label2 = working;
                    else
                        m_selectedItemBar.Label2 = string.Empty;
				}
			
			} else if( m_selectedItemBar != null ) {
				m_selectedItemBar.Label2 = string.Empty;
			}
		}

		void IExplorerControl.Deactivate()
		{
			// Clears the folder, the selection and the tree, then removes the event subscriptions
			// that Activate added.
			m_folder = null;

			m_bomItemSelectionSet.Clear();
			m_treeListDriver.ClearObjects();

			// Events
			ExplorerApp.Application.DataChange -= new EventHandler<DataChangeEventArgs>( this.OnDataChange );
			CurrentWorkingFolder.WorkingFolderRefreshed -= new EventHandler( RefreshCurrentWorkingFolder );
		}

        public ISelectionProvider SelectionProvider
        {
            get { return m_bomItemSelectionSet; }
        }
        
		void IExplorerControl.Activate( IExplorerObject activatedObject )
		{
			// Objects that are not folders are ignored, leaving the current view as it is.
			if( !( activatedObject is Connectivity.Explorer.Document.DocFolder ) )
					return;

			DocFolder folder = activatedObject as DocFolder;

			// A folder whose path no longer exists shows an error and leaves the previous folder
			// and tree in place.
			if( !Folders.FolderPathExists( folder.FullName ) ) {

				CommonMessageBox.Show( CompUtilities.ResourceUtil.GetString("itemsLostFromSelectionSet")
					, CompUtilities.ResourceUtil.GetString("errorDlgTitle") );

				return;
			}

            // The folder must be stored before Populate, which reads its files and working folder.
            m_folder = folder;
		    this.Populate(true);

			// The current folder will never be null if this method is called
			CurrentWorkingFolder.WorkingFolderRefreshed += new EventHandler( RefreshCurrentWorkingFolder );
            ExplorerApp.Application.DataChange += new EventHandler<DataChangeEventArgs>(this.OnDataChange);
		}
		
		#endregion
		
		#region IExplorerControl Members


        public ICustomizer Customizer
        {
            get { return this.m_treeListDriver.Customizer; }
        }

        public CommandProviderSet CommandProviders
        {
            get { return m_treeListDriver.DefaultProviderSet; }
        }
		
	    #endregion

		#region IExplorerControl Members

        void IExplorerControl.Refresh()
        {
            // Resets the customizer's metadata and reapplies it before the full rebuild.
            m_needsRefresh = false;
            m_treeListDriver.Customizer.State.ResetMetaData();
            m_treeListDriver.Customizer.Apply();
            this.Populate(true);
        }

		#endregion

        #region IExplorerControlHelpContextProvider Members

        public string HelpContext
        {
            get { return string.Empty; }
        }

        #endregion

        private void OnDataChange(object sender, DataChangeEventArgs args)
        {
            // The reload is deferred only when this control sits hidden behind another view in a
            // MultiViewControl. Otherwise any addition, update or removal rebuilds the tree at
            // once.
            MultiViewControl view = ExplorerApp.Application.ExplorerForm.ViewControl as MultiViewControl;
            if (view != null && view.GetActiveControl() != this)
            {
                m_needsRefresh = true;
            }
            else if (args.ChangeList.Additions.Count > 0 || args.ChangeList.Updates.Count > 0 || args.ChangeList.Removals.Count > 0)
                Populate(true);
        }

        private void OnSelectionChanged(Connectivity.Explorer.Framework.TreeListDriver sender, IList<IExplorerObject> selectedObjects)
        {
            // The status bar is updated only while the tree is visible and the main form exists.
            if (m_treeList.Visible && ExplorerApp.Application.ExplorerForm != null)
            {
                UpdateStatusBar(selectedObjects.Count);
            }
        }


        #region IHotCellHandler Members

        public string GetHotCellToolTip(IExplorerObject explorerObject, PropertyDefinition propDef, object currentValue, string currentToolTip)
        {
            string toolTip = currentToolTip;
            // A registered handler takes precedence over the built-in key.
            IHotCellHandler handler = m_hotCellHandlers[propDef.Key] as IHotCellHandler;
            if (handler != null)
            {
                toolTip = handler.GetHotCellToolTip(explorerObject, propDef, currentValue, currentToolTip);
            }
            else if (propDef.Key == IN_MULTI_DEFS_PROP_KEY && currentValue != null)
            {
                // Compared as text with bool.TrueString, so a boxed true qualifies, and so does
                // any value whose ToString gives the same text.
                if (currentValue.ToString() == bool.TrueString)
                {
                    toolTip += System.Environment.NewLine + CompUtilities.ResourceUtil.GetString("ctrlClickMessage");
                }
            }
            return toolTip;
        }
        public bool IsHotCell(IExplorerObject row, PropertyDefinition propDef, object currentValue)
        {
            // A cell is hot only through a registered handler, or when it has the built-in key and
            // its value reads as true.
            bool toRet = false;
            IHotCellHandler handler = m_hotCellHandlers[propDef.Key] as IHotCellHandler;
            if (handler != null)
            {
                toRet = handler.IsHotCell(row, propDef, currentValue);
            }
            else if (propDef.Key == IN_MULTI_DEFS_PROP_KEY && currentValue != null)
            {
                if (currentValue.ToString() == bool.TrueString)
                {
                    toRet = true;
                }
            }
            return toRet;
        }
        public void OnHotCellClicked(IExplorerObject row, PropertyDefinition propDef, object currentValue)
        {
            IHotCellHandler handler = m_hotCellHandlers[propDef.Key] as IHotCellHandler;
            if (handler != null)
            {
                handler.OnHotCellClicked(row, propDef, currentValue);
            }
            else if (propDef.Key == IN_MULTI_DEFS_PROP_KEY)
            {
                ExplorerCommand com = new ShowMultiDefsCommand();
                com.Execute();
            }
        }


        #endregion

        #region IMultiViewCompatibleControl Members

        public bool NeedsRefresh
        {
            get
            {
                return m_needsRefresh;
            }
            set
            {
                m_needsRefresh = value;
            }
        }

        public void PreShow()
        {
            // Carries out the refresh deferred by OnDataChange just before the control is shown.
            if (m_needsRefresh)
            {
                ((IExplorerControl)this).Refresh();
                m_needsRefresh = false;
            }
        }

        /// <summary>
        /// Brings the status bar counts in line with this control once it is shown.
        /// </summary>
        public void PostShow() { UpdateStatusBar(); }
        public void PreHide() {}
        public void PostHide() {}

        #endregion
    }
}
