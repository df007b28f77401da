/*
 * Shows the owner's model hierarchy as a checkbox tree, built recursively from the owner's model
 * and kept in step with it afterwards. A check change made in the tree is reported through
 * OnNodeStateChanged and copied down to the node's descendants. While that runs,
 * m_ignoreDataChangeEvent stops OnModelChanged from writing the owner's model states back onto the
 * nodes. Later activations only refresh the check states, with AfterCheck unhooked. Models that
 * are disabled or have no checkbox refuse checks, disabled ones also refuse selection, and mouse
 * movement picks a tooltip by the hovered node's Tag.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Connectivity.AutoCAD.Forms
{
	public partial class HierarchyTreeView : NodeControl
	{
        /// <summary>
        /// Setting Checked in code raises AfterCheck too, so the assignments in CheckAllChildNodes
        /// re-enter this handler and every changed descendant is reported as well.
        /// </summary>
        public void OnTreeViewAfterCheck( object sender, TreeViewEventArgs e )
        {
            // While set, OnModelChanged returns at once, so the owner's ModelChanged notifications
            // raised by this change cannot write states back onto the nodes mid-update.
            m_ignoreDataChangeEvent = true;
            OnNodeStateChanged( this, new NodeStateChangedEventArgs( (IModel) e.Node.Tag, e.Node.Checked ) );

            if ( e.Node.Nodes.Count > 0 )
            {
                CheckAllChildNodes( e.Node );
            }

            m_ignoreDataChangeEvent = false;
        }

        /// <summary>
        /// Collects the Tag of every checked node in pre-order, so parents come before their
        /// children; the list is empty when nothing is checked.
        /// </summary>
        public ArrayList GetSelectedItems()
        {
            ArrayList arrayList = new ArrayList();
            GetSelectedItems( m_treeView.Nodes, arrayList );
            return arrayList;
        }

        private void GetSelectedItems( TreeNodeCollection tnCollection, ArrayList arrayList )
        {
            if ( tnCollection == null || tnCollection.Count == 0 ) return;

            foreach ( TreeNode tNode in tnCollection)
            {
                if ( tNode.Checked )
                    arrayList.Add( tNode.Tag );
                GetSelectedItems( tNode.Nodes, arrayList );
            }
        }

        /// <summary>
        /// Each child takes this node's state and then passes its own state on, so a child whose
        /// BeforeCheck cancels the change passes its unchanged state to its descendants.
        /// </summary>
        private void CheckAllChildNodes( TreeNode node )
        {
            foreach ( TreeNode tNode in node.Nodes )
            {
                tNode.Checked = node.Checked;

                if ( tNode.Nodes.Count > 0 )
                {
                    CheckAllChildNodes( tNode );
                }
            }
        }

        #region private methods
        /// <summary>
        /// TVM_SETITEM is the Win32 tree-view message that sets an item's attributes from a TVITEM.
        /// </summary>
        public const int TV_FIRST = 0x1100;
        public const int TVM_SETITEM = TV_FIRST + 63;

        [DllImport( "user32.dll", EntryPoint = "SendMessage" )]
        private static extern IntPtr SendMessage( IntPtr hWnd, uint Msg, IntPtr wParam, IntPtr lParam );

        /// <summary>
        /// Builds one node per model depth-first and uses the same type-based image for the normal
        /// and selected states.
        /// </summary>
        private void PopulateView( IModel model, TreeNode parentNode )
        {
            TreeNode node = new TreeNode( model.DisplayName, HierarchyViewControl.GetImageIndex( model.Type ), HierarchyViewControl.GetImageIndex( model.Type ) );
            node.Tag = model;
            node.Checked = model.Checked;

            if ( parentNode == null )
            {
                m_treeView.Nodes.Add( node );
            }
            else
            {
                parentNode.Nodes.Add( node );
            }

            // Runs after the node has been added, so the node belongs to the control when
            // RemoveTreeNodeCheckbox reads its native handle.
            if ( model.HasCheckbox == false )
            {
                RemoveTreeNodeCheckbox( m_treeView, node );
            }

            if ( model.Enabled == false )
            {
                node.ForeColor = DisabledForeColor;
                node.BackColor = DisabledBackColor;
            }

            IEnumerator children = model.ChildrenIterator;

            while ( children.MoveNext() )
            {
                IModel child = (IModel) children.Current;
                PopulateView( child, node );
            }
        }

        public override void ActivateView()
        {
            PopulateViewModel();
            base.ActivateView();
        }

        /// <summary>
        /// Clearing the state-image bits (mask 0xF000, state 0) leaves the native control with no
        /// checkbox image to draw for this one item. The struct is copied to unmanaged memory
        /// because the message takes a pointer.
        /// </summary>
        private void RemoveTreeNodeCheckbox( TreeView treeView, TreeNode node )
        {
            TVITEM tvi = new TVITEM();

            tvi.hItem = node.Handle;
            tvi.mask = TVIF_STATE;
            tvi.stateMask = TVIS_STATEIMAGEMASK;
            tvi.state = 0;

            IntPtr lParam = Marshal.AllocHGlobal( Marshal.SizeOf( typeof( TVITEM ) ) );

            Marshal.StructureToPtr( tvi, lParam, false );

            // Send message; without user32 (off Windows) the check box stays.
            try
            {
                SendMessage( treeView.Handle, TVM_SETITEM, IntPtr.Zero, lParam );
            }
            catch ( DllNotFoundException )
            {
            }
            catch ( EntryPointNotFoundException )
            {
            }

            // The caught exceptions are swallowed, so the buffer is also freed when the native
            // call is unavailable.
            Marshal.FreeHGlobal( lParam );
        }
        #endregion

        #region protected methods
        /// <summary>
        /// The first call builds and expands the whole tree. Later calls keep the existing nodes
        /// and only copy check states from the models held in their Tags.
        /// </summary>
        protected override void PopulateViewModel()
        {
            m_treeView.BeginUpdate();

            IModel model = m_owner.Model;

            if ( m_treeView.Nodes.Count == 0 )
            {
                PopulateView( model, null );
                m_treeView.ExpandAll();
            }
            else
            {
                // UpdateNodes starts at the root's children, so the root node's own check state is
                // not refreshed here.
                TreeNode root = m_treeView.Nodes[0];
                // The nodes only take the model's states here: AfterCheck would write each one
                // back and push a parent's state onto its children, losing their own.
                m_treeView.AfterCheck -= new TreeViewEventHandler( OnTreeViewAfterCheck );
                UpdateNodes( root );
                m_treeView.AfterCheck += new TreeViewEventHandler( OnTreeViewAfterCheck );
            }

            m_treeView.EndUpdate();
        }
        #endregion

        #region event handlers
        /// <summary>
        /// Finds each changed model's node by Identifier anywhere in the tree. It assigns Checked
        /// only when the state differs, because each assignment raises AfterCheck, which reports
        /// back to the owner and cascades to the node's children.
        /// </summary>
        private void OnModelChanged( IEnumerator models, EventArgs e )
        {
            if ( m_ignoreDataChangeEvent )
            {
                return;
            }

            while ( models.MoveNext() )
            {
                IModel model = (IModel) models.Current;

                TreeNode TreeNode = FindTreeNode( model, m_treeView.Nodes );

                if ( TreeNode != null )
                {
                    if ( TreeNode.Checked != model.Checked )
                    {
                        TreeNode.Checked = model.Checked;
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Searches only the top-level nodes, unlike FindTreeNode.
        /// </summary>
        private TreeNode FindNode( IModel model )
        {
            TreeNode foundNode = null;

            foreach ( TreeNode tNode in m_treeView.Nodes)
            {
                if ( model.Identifier.Equals( ( (IModel) tNode.Tag ).Identifier ) )
                {
                    foundNode = tNode;
                    break;
                }
            }

            return foundNode;
        }

        /// <summary>
        /// Depth-first search that returns the first matching node in pre-order, or null when no
        /// node's model has that Identifier.
        /// </summary>
        private TreeNode FindTreeNode( IModel model, TreeNodeCollection collection )
        {
            TreeNode foundTreeNode = null;

            foreach ( TreeNode node in collection)
            {
                if ( model.Identifier.Equals( ( (IModel) node.Tag ).Identifier ) )
                {
                    foundTreeNode = node;
                    break;
                }
                else
                {
                    foundTreeNode = FindTreeNode( model, node.Nodes );

                    if ( foundTreeNode != null )
                    {
                        break;
                    }
                }
            }

            return foundTreeNode;
        }

        /// <summary>
        /// Cancels both user clicks and changes made in code, such as those from CheckAllChildNodes
        /// or OnModelChanged, for models that are disabled or have no checkbox.
        /// </summary>
        private void m_treeView_BeforeCheck( object sender, TreeViewCancelEventArgs e )
        {
            IModel model = (IModel) e.Node.Tag;

            if ( model.Enabled == false ||
                model.HasCheckbox == false )
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Applies the disabled colors again when selection of a disabled node is refused.
        /// </summary>
        private void m_treeView_BeforeSelect( object sender, TreeViewCancelEventArgs e )
        {
            IModel model = (IModel) e.Node.Tag;

            if ( model.Enabled == false )
            {
                e.Node.BackColor = DisabledBackColor;
                e.Node.ForeColor = DisabledForeColor;
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Nodes without a checkbox keep their state but are still recursed into, so their
        /// descendants are refreshed.
        /// </summary>
        private void UpdateNodes( TreeNode node )
        {
            foreach ( TreeNode n in node.Nodes )
            {
                if ( ( (IModel) n.Tag ).HasCheckbox )
                {
                    n.Checked = ( (IModel) n.Tag ).Checked;
                }

                UpdateNodes( n );
            }
        }
        #region private fields
        /// <summary>
        /// Set to true only inside OnTreeViewAfterCheck.
        /// </summary>
        private bool m_ignoreDataChangeEvent = false;
        private Hashtable m_expandedNodes = new Hashtable();
        private HierarchyViewControl m_owner;

        /// <summary>
        /// Maps a node's Tag to the object whose ToString() becomes that node's tooltip text.
        /// </summary>
        private Hashtable m_vhiToTooltip = new Hashtable();

        /// <summary>
        /// Sequential layout matching the Win32 TVITEM; CharSet.Auto marshals lpszText as the
        /// platform's native string type.
        /// </summary>
        [StructLayout( LayoutKind.Sequential, CharSet = CharSet.Auto )]
        public struct TVITEM
        {
            public int mask;
            public IntPtr hItem;
            public int state;
            public int stateMask;

            [MarshalAs( UnmanagedType.LPTStr )]
            public string lpszText;
            public int cchTextMax;
            public int iImage;
            public int iSelectedImage;
            public int cChildren;
            public IntPtr lParam;
        }

        public const int TVIF_STATE = 0x8;
        public const int TVIS_STATEIMAGEMASK = 0xF000;
        #endregion

        #region controls
        public System.Windows.Forms.TreeView m_treeView;
        private System.Windows.Forms.TreeNode m_lastTreeNode = null;
        #endregion

        #region constructors
        /// <summary>
        /// The owner must be non-null, because its ImageList supplies the images that GetImageIndex
        /// indexes into.
        /// </summary>
        public HierarchyTreeView( HierarchyViewControl owner )
        {
            InitializeComponent();
            m_owner = owner;
            m_treeView.ImageList = m_owner.ImageList;
        }
        #endregion

        #region private 

        /// <summary>
        /// The handlers are attached only at run time, so the designer never subscribes to the
        /// owner's ModelChanged.
        /// </summary>
        private void HierarchyTreeView_Load( object sender, EventArgs e )
        {
            if ( ! this.DesignMode )
            {
                m_treeView.MouseMove += new MouseEventHandler( m_treeView_MouseMove );

                // We need to keep our version in sync with any underlying changes
                // in the data. This event handler allows us to keep up-to-date.

                m_owner.ModelChanged += new HierarchyViewControl.ModelChangedHandlder( OnModelChanged );
            }
        }

        /// <summary>
        /// GetNodeAt matches the whole row, and the Bounds test narrows it to the node's label.
        /// </summary>
        private void m_treeView_MouseMove( object sender, MouseEventArgs e )
        {
            TreeNode node = m_treeView.GetNodeAt( e.X, e.Y );

            if ( node != null )
            {
                if ( node.Bounds.Contains( e.X, e.Y ) )
                {
                    // Returning while the pointer stays on the same node avoids resetting the
                    // tooltip on every mouse move.
                    if ( node == m_lastTreeNode )
                    {
                        return;
                    }
                    else
                    {
                        m_lastTreeNode = node;
                    }

                    if ( ( node != null ) && ( node.Tag != null ) && ( m_vhiToTooltip.Contains( node.Tag ) ) )
                    {
                        m_toolTip.SetToolTip( m_treeView, m_vhiToTooltip[node.Tag].ToString() );
                    }
                    else
                    {
                        m_toolTip.SetToolTip( m_treeView, string.Empty );
                    }

                    return;
                }
            }

            // Leaving every label clears both fields, so moving back onto the same node sets its
            // tooltip again.
            m_lastTreeNode = null;
            m_toolTip.SetToolTip( m_treeView, string.Empty );
        }
        #endregion
	}
}
