/*
 * Edits one layer filter: its name and its expression. The constructor turns the filter's
 * expression tree into FilterComponent rows in filterView_, which gridFilter_ edits, and points a
 * preview grid at a LayerView of the same filter. Each change to those rows reaches UpdateFilter
 * through ListChanged, which joins the row expressions, writes them into the real filter, shows
 * the result in the text box and refreshes the preview. OK writes the name and the text box's
 * expression back, while Cancel restores the expression captured at construction. Splitter
 * position and column widths come from the user configuration on load and go back to it on close.
 */
using System;
using System.Windows.Forms;
using System.Text;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Internal.Forms;

namespace Autodesk.AutoCAD.LayerManager {
	[ConfigurationSectionName( "LayerFilterProperties" )]
	partial class FilterEditor : Form {
        // The editor form (Layer filter properties) is created each time the
        // Layer filter properties button is pressed.  The caller provides the filter
        // that's being edited.
        private const uint HIDC_LAYERFILTERPROPERTIES_EDITBOX = 2163410404u;
        private const uint HIDC_LAYERFILTERPROPERTIES_BUTTON = 2163410405u;
        private const uint HIDC_LAYERFILTERPROPERTIES_FILTER_GRID = 2163410406u;
        private const uint HIDC_LAYERFILTERPROPERTIES_PREVIEW_LISTVIEW = 2163410407u;
        // Save/restore grid column widths.
        private const string PrefTagColumnWidths = "ColumnWidths";
        private System.Windows.Forms.Label labelName_;
        private System.Windows.Forms.TextBox editName_;
        // button the user pushes to get rid of the dialog and apply the
        // edits
        private System.Windows.Forms.Button btnOK_;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label labelFilterDefinition_;
        // other dialog buttons
        private System.Windows.Forms.Button btnShowExample_;
        private System.Windows.Forms.Button btnHelp_;
        // Holds the expression we're building/editing.
        private System.Windows.Forms.TextBox textBoxFilterExpression;
        // grid where each row in the list manager has: optional logical
        // operator, column name, operator, value
        private FilterGrid gridFilter_;
        private System.Windows.Forms.Splitter splitter_;
        private ContextMenu cmRowHeader_;
        private MenuItem ID_FILTERCTX_DUPLICATE;
        private MenuItem ID_FILTERCTX_DELETEROW;
        // cancel out without doing anything
        private System.Windows.Forms.Button btnCancel_;
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider_;
        private System.Windows.Forms.Label label1;
        private LayerGrid gridPreview_;
        private LayerFilterProxy filter_;
        private LayerView layerView_;
        private FilterView filterView_;
        private ContextMenu cmColumnHeader_;

        /// <summary>
        /// The help provider is created before InitializeComponent, but the Add calls must follow
        /// it, because the controls they register are only built there. The unchecked casts keep
        /// the bit pattern of uint ids above int.MaxValue, giving negative ints instead of an
        /// overflow error.
        /// </summary>
        internal FilterEditor(LayerViewManager mgr, LayerFilterProxy filter, ImageList imageList, ContextMenu headerMenu) {
            helpProvider_ = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            this.InitializeComponent();
            // Setup help.
            helpProvider_.Add(editName_, unchecked( (int)HIDC_LAYERFILTERPROPERTIES_EDITBOX ));
            helpProvider_.Add(btnShowExample_, unchecked( (int)HIDC_LAYERFILTERPROPERTIES_BUTTON ));
            helpProvider_.Add( gridFilter_, unchecked( (int)HIDC_LAYERFILTERPROPERTIES_FILTER_GRID ) );
            helpProvider_.Add( gridPreview_, unchecked( (int)HIDC_LAYERFILTERPROPERTIES_PREVIEW_LISTVIEW ) );
            helpProvider_.Add( btnOK_, 65537 );
            helpProvider_.Add( btnCancel_, 65538 );
            helpProvider_.Add( btnHelp_, 65539 );
            helpProvider_.HelpTopic = "LayerFilterPropertiesDialog";

            // keep track of the layer filter that the dialog is setting
            this.cmColumnHeader_ = headerMenu;
            this.filter_ = filter;
            // A separate view containing the filter components for this filter.
            this.filterView_ = new FilterView();
            // A null tree leaves filterView_ empty, so the grid starts with no rows.
            AndExpression[] exps = filter_.RealFilter.GetFilterExpressionTree();
            if( exps != null ) {
                foreach( AndExpression exp in exps )
                    this.filterView_.Add( new FilterComponent( exp ) );
            }
            // Subscribing only after the rows are added keeps those initial Adds from running
            // UpdateFilter and rewriting the filter before the dialog is shown.
            this.filterView_.ListChanged += new System.ComponentModel.ListChangedEventHandler( filterView__ListChanged );
            this.gridFilter_.InitializeColumns( this.filterView_, imageList, mgr.CurrentDatabase.TileMode, mgr.CurrentDatabase.PlotStyleMode, mgr.LinetypeCache );
            this.gridFilter_.HorizontalScrollBar.Scroll += new ScrollEventHandler( HorizontalScrollBar_Scroll );
            // set up the preview grid
            this.layerView_ = new LayerView( mgr );
            // The preview lists the layers that the filter being edited currently selects.
            this.layerView_.SetCurrentView( filter, false, false );
            this.gridPreview_.InitializeColumns(mgr, this.layerView_, imageList, true);
            // We need to know when the width changes, so we can resize the preview to match.
            this.gridFilter_.ColumnWidthChanged += new EventHandler( gridFilter__ColumnWidthChanged );
            this.SyncColumnWidths();
            this.editName_.Text = (string)filter.Name;
            this.textBoxFilterExpression.Text = filter.RealFilter.FilterExpression;
            // A null FilterExpression shows as an empty text box, so Cancel treats a zero-length
            // saved text as null again.
            this.originalExpression_ = textBoxFilterExpression.Text;
        }

        private string originalExpression_;

        /// <summary>
        /// The name is written before the try, so it is applied even if the expression is rejected.
        /// A whitespace-only expression is stored as null. AutoCAD runtime exceptions from the
        /// setter are swallowed, so the handler completes and the button's OK result still closes
        /// the dialog.
        /// </summary>
        private void btnOK__Click( object sender, System.EventArgs e ) {
            filter_.Name = this.editName_.Text;
            try {
                string exp = textBoxFilterExpression.Text;
                if ( exp.Trim().Length == 0 )
                    exp = null;
                filter_.RealFilter.FilterExpression = exp;
            }
            catch ( Autodesk.AutoCAD.Runtime.Exception ) {
                // ignore
            }
        }

        /// <summary>
        /// Rows are joined with " OR " and empty rows are skipped. For rows "A", "", "B" the result
        /// is "A OR B". If the first row is empty and the second is "B", the buffer is still empty,
        /// so no separator is added and the result is "B". No text at all becomes null.
        /// </summary>
        internal void UpdateFilter() {
            StringBuilder sb = new StringBuilder();
            int count = this.filterView_.Count;
            if ( count > 0 ) {
                sb.Append( ( (FilterComponent)this.filterView_[0] ).Expression.Trim() );
                for( int i = 1; i < count; i++ ) {
                    string exp = ( (FilterComponent)this.filterView_[i] ).Expression.Trim();
                    if( exp.Length > 0 ) {
                        if( sb.Length > 0 )
                            sb.Append( " OR " );
                        sb.Append( exp );
                    }
                }
            }
            string filterExp = sb.ToString();
            if ( filterExp.Trim().Length == 0 )
                filterExp = null;
            // Writing only on a change spares an unneeded preview refresh. The text box and
            // preview are updated even when the setter threw.
            if( filterExp != this.filter_.RealFilter.FilterExpression ) {
                try {
                    this.filter_.RealFilter.FilterExpression = filterExp;
                }
                catch( Autodesk.AutoCAD.Runtime.Exception ) {
                    // ignore bad expressions
                }
                this.textBoxFilterExpression.Text = filterExp;
                this.layerView_.SetCurrentView( this.filter_, false, false );
            }
        }

        private void filterView__ListChanged( object sender, System.ComponentModel.ListChangedEventArgs e ) {
            this.UpdateFilter();
        }

        /// <summary>
        /// Set while SyncColumnWidths runs, so a width change it makes cannot re-enter it through
        /// ColumnWidthChanged.
        /// </summary>
        private bool inSyncColumnWidths;

        private void SyncColumnWidths() {
            if( this.inSyncColumnWidths )
                return;
			this.inSyncColumnWidths = true;
			try {
                System.Windows.Forms.GridColumnStylesCollection filterCS = this.gridFilter_.TableStyle.GridColumnStyles,
                    previewCS = this.gridPreview_.TableStyle.GridColumnStyles;
                // the gridFilter contains columns for operator, column, operator, value, ignorecase
                // the preview only needs a column for column, so we can use the first column for our own stuff
                int minWidth = gridFilter_.Font.Height * 2;
                for( int i = 0 ; i < filterCS.Count ; i++ ) {
                    if( filterCS[i].Width < minWidth )
                        filterCS[i].Width = minWidth;
                    previewCS[i].Width = filterCS[i].Width;
                }
                // The filter grid's row header sits left of its first column. Widening the
                // preview's first column by that amount lines the later columns up, e.g. width 100
                // plus header 20 gives 120.
                previewCS[0].Width = filterCS[0].Width + this.gridFilter_.RowHeaderWidth;
			}
			finally {
				this.inSyncColumnWidths = false;
			}
        }

        /// <summary>
        /// Each stored width falls back to a localized default, keyed by the column's mapping name
        /// and parsed as an int. EnsureFiltersVisible runs after the splitter is restored, so it
        /// adjusts the restored position.
        /// </summary>
        protected override void OnLoad( EventArgs e ) {
            CenterToParent();
            base.OnLoad( e );
            // Restore position.
			using ( AutoCAD.ApplicationServices.IConfigurationSection session = AutoCAD.ApplicationServices.Application.UserConfigurationManager.OpenDialogSection( this ) ) {
				this.splitter_.SplitPosition = (int)session.ReadProperty( "SplitPosition", this.splitter_.SplitPosition );
				// Restore column widths.
				using ( AutoCAD.ApplicationServices.IConfigurationSection sec = session.CreateSubsection( PrefTagColumnWidths ) ) {
					foreach ( DataGridColumnStyle cs in this.gridFilter_.TableStyle.GridColumnStyles )
						cs.Width = (int)sec.ReadProperty( cs.MappingName,
                            int.Parse( LocalResources.GetString( "FilterDefaultColumnWidth_" + cs.MappingName ) )
						);
				}
			}
            EnsureFiltersVisible();
            editName_.Select();
            editName_.SelectAll();
        }

        /// <summary>
        /// Mirrors OnLoad, writing under the same section and subsection names so the next dialog
        /// reads them back.
        /// </summary>
        protected override void OnClosed( EventArgs e ) {
			// Save position.
			using ( AutoCAD.ApplicationServices.IConfigurationSection session = AutoCAD.ApplicationServices.Application.UserConfigurationManager.OpenDialogSection( this ) ) {
				session.WriteProperty( "SplitPosition", this.splitter_.SplitPosition );
				// Save column widths.
				using ( AutoCAD.ApplicationServices.IConfigurationSection sec = session.CreateSubsection( PrefTagColumnWidths ) ) {
					foreach ( DataGridColumnStyle cs in this.gridFilter_.TableStyle.GridColumnStyles )
						sec.WriteProperty( cs.MappingName, cs.Width );
				}
			}
			base.OnClosed( e );
        }

        private void gridFilter__ColumnWidthChanged( object sender, EventArgs e ) {
            this.SyncColumnWidths();
        }

        private void HorizontalScrollBar_Scroll( object sender, ScrollEventArgs e ) {
            // Synchronize the horizontal scrolling on the two grids.
            this.gridPreview_.InvokeScroll( sender, e );
        }

        /// <summary>
        /// The column header gets the menu passed in by the caller. A row header or cell gets the
        /// row menu only when its index is below the list count, so a blank row past the last item
        /// shows nothing. The clicked row is kept for the menu handlers.
        /// </summary>
        private void gridFilter__ContextMenuPopping( object sender, BaseGrid.ContextMenuPoppingEventArgs e ) {
            e.Menu = null; // default to not popping up anything
            switch ( e.HitTestInfo.Type ) {
                case System.Windows.Forms.DataGrid.HitTestType.ColumnHeader:
                    e.Menu = cmColumnHeader_;
                    break;

                case System.Windows.Forms.DataGrid.HitTestType.RowHeader:
                case System.Windows.Forms.DataGrid.HitTestType.Cell:
                    if( e.HitTestInfo.Row < gridFilter_.ListManager.Count ) {
                        e.Menu = cmRowHeader_;
                        clickRow_ = e.HitTestInfo.Row;
                    }
                    break;
            }
        }

        /// <summary>
        /// The clone is appended at the end of the list, not placed after the clicked row.
        /// </summary>
        private void ID_FILTERCTX_DUPLICATE_Click( object sender, EventArgs e ) {
            this.gridFilter_.ListManager.List.Add( ( (FilterComponent)this.gridFilter_.ListManager.List[ clickRow_ ] ).Clone() );
        }

        /// <summary>
        /// Stays -1 until a row menu has been popped.
        /// </summary>
        int clickRow_ = -1;

        private void ID_FILTERCTX_DELETEROW_Click( object sender, EventArgs e ) {
            this.gridFilter_.ListManager.List.RemoveAt( clickRow_ );
        }

        private void btnShowExample__Click( object sender, EventArgs e ) {
            helpProvider_.InvokeHelp( "LayerFilterExample" );
        }

        private void btnHelp__Click( object sender, EventArgs e ) {
            helpProvider_.InvokeHelp( "LayerFilterPropertiesDialog" );
        }

        /// <summary>
        /// A rejected name cancels validation and keeps focus in the box. btnCancel_ does not cause
        /// validation, so Cancel still closes the dialog.
        /// </summary>
        private void editName__Validating( object sender, System.ComponentModel.CancelEventArgs e ) {
            e.Cancel = !filter_.ValidateName( editName_.Text );
        }

        /// <summary>
        /// UpdateFilter writes each edit into the real filter while the dialog is open, so Cancel
        /// must put the starting expression back.
        /// </summary>
        private void btnCancel__Click( object sender, EventArgs e ) {
            this.filter_.RealFilter.FilterExpression = originalExpression_.Length == 0 ? null : originalExpression_;
        }

        /// <summary>
        /// Makes room for every row plus four spare rows at the row height plus 2. With height 18
        /// and 3 rows: 20 * 7 = 140; a 100-pixel grid moves the splitter by 40. If the preview is
        /// then under 30 pixels, the form grows by 30.
        /// </summary>
        private void EnsureFiltersVisible() {
            int splitterSpace = ( gridFilter_.TableStyle.PreferredRowHeight + 2 ) * ( this.filterView_.Count + 4 ) - gridFilter_.Height;
            if ( splitterSpace > 0 )
                this.splitter_.SplitPosition += splitterSpace;
            if ( gridPreview_.Height < 30 ) {
                this.Height += 30;
            }
        }

    }

}
