/*
 * Paints the in-use column. Filter rows show their tree node's image from the supplied list,
 * centred in the cell. Other rows fall back to base painting. The column repaints whenever the
 * manager reports a new current layer, and it offers no tooltips.
 */
using System.Windows.Forms;
using System.Drawing;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.LayerManager
{
    /// <summary>
    /// Special icon column for rendering 'in-use' filters.
    /// </summary>
    internal class LayerGridUsedColumn : LayerGridBaseColumn
    {
        private ImageList icons_;
        private LayerViewManager mgr_;

        public LayerGridUsedColumn(LayerViewManager mgr, 
            string mappingName, 
            string headerText, 
            LayerPropertyPainter painter,
            ImageList icons)
            : base(mappingName, headerText, painter, null)
        {
            icons_ = icons;
            mgr_ = mgr;
            // The handler only invalidates the column, so icons are redrawn after the current
            // layer changes.
            mgr_.CurrentLayerChanged +=new LayerViewManager.CurrentItemChangedHandler(mgr__CurrentLayerChanged);
        }

        protected override void PaintForeground(Graphics g, 
        Rectangle bounds, 
        CurrencyManager source, 
        int rowNum, 
        Brush backBrush, 
        Brush foreBrush, 
        bool alignToRight)
        {
            // Centres the icon. For example, a cell 40 wide with 16-pixel icons gives dx = 12. A
            // cell narrower than the icon gives a negative dx, and then nothing is painted, not
            // even by base.
            int dx = (bounds.Width - icons_.ImageSize.Width)/2;
            if(dx < 0)
                return;

            LayerFilterProxy proxy = source.List[rowNum] as LayerFilterProxy;
            if(proxy != null)
                icons_.Draw (g, bounds.X + dx, bounds.Y, proxy.TreeNode.ImageIndex);
            else
                base.PaintForeground (g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
        }

        void mgr__CurrentLayerChanged(object sender, LayerViewManager.CurrentItemChangedEventArgs e)
        {
            // Repaints the whole column rather than individual rows.
            Invalidate();
        }

        public override string GetToolTipText (CurrencyManager source, int rowNum, ref Rectangle bounds)
        {
            // Null means this column shows no tooltip for any row.
            return null;
        }
    };
}
