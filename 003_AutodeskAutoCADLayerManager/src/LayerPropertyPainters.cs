using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Text;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.LayerManager
{
    /// <summary>
    /// Handles painting values in grid columns.
    /// </summary>
    internal abstract class LayerPropertyPainter
    {
        /// <summary>
        /// Paints a value.
        /// </summary>
        /// 
        /// <param name="g">graphics surface</param>
        /// <param name="val">value</param>
        /// <param name="bounds">bounding rectangle for the paint</param>
        /// <param name="backBrush">GridBackground</param>
        /// <param name="foreBrush">GridForeground</param>
        /// <param name="font"></param>
        /// <param name="alignToRight"></param>
        /// <param name="rec"></param>
        public abstract void Paint(
            AbstractLayerRecord rec,
            object val,
            Graphics g,
            Rectangle bounds,
            Brush backBrush,
            Brush foreBrush,
            Font font,
            bool alignToRight);

        /// <summary>
        /// Gets text for a tooltip hover over a value.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="bounds"></param>
        /// <returns></returns>
        public abstract string GetToolTipText(object val, ref Rectangle bounds);

        /// <summary>
        /// Calculates size needed to paint the value.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="g"></param>
        /// <param name="font"></param>
        /// <returns></returns>
        public abstract SizeF MeasureItem(object val, Graphics g, Font font);

        /// <summary>
        /// Calculates the content bounds of a cell, for sorting purposes - mainly used for centering content.
        /// </summary>
        /// <param name="cell"></param>
        /// <param name="font"></param>
        /// <returns></returns>
        public virtual Rectangle GetTextBounds(Rectangle cell, Font font)
        {
            return cell;
        }

        public const int Margin = 4;

        /// <summary>
        /// Utility to draw text in the standard mode.
        /// </summary>
        /// <param name="g"></param>
        /// <param name="text"></param>
        /// <param name="font"></param>
        /// <param name="brush"></param>
        /// <param name="bounds"></param>
        public void DrawString(Graphics g, string text, Font font, Brush brush, Rectangle bounds)
        {
            // The brush must be a SolidBrush; its color is passed to TextRenderer, which takes no
            // brush.
            SolidBrush sb = (SolidBrush) brush;

            g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit; 

            // Single line, vertically centered, ellipsis when too long.
            TextRenderer.DrawText (g, text, font, bounds, sb.Color,
                TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine);
        }
    };

    /// <summary>
    /// Description of color value columns.
    /// </summary>
    internal class ColorPropertyPainter :
        LayerPropertyPainter
    {
        #region implementation

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="imageList"></param>
        /// <param name="iconVaries"></param>
        public ColorPropertyPainter(ImageList imageList, int iconVaries)
        {
            variesIcon_ = iconVaries;
            icons_ = imageList;

            // A default color's text is used as the label for mixed values.
            using (Autodesk.AutoCAD.Colors.Color color = new Autodesk.AutoCAD.Colors.Color())
                byLayerText_ = color.ToString();
        }

        /// <summary>
        /// Provides size to layout a painted value.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="g"></param>
        /// <param name="font"></param>
        /// <returns></returns>
        public override SizeF MeasureItem (object val, Graphics g, Font font)
        {
            // Null means no rows and takes no space; DBNull is measured as the mixed label.
            if(val == null)
                return new SizeF();

            string str;
            if(val == DBNull.Value)
                str = byLayerText_;
            else
                str = val.ToString();

            SizeF retVal = g.MeasureString(str, font);

            // Adds the swatch (four fifths of the font height) and margins; for a 15 px font 12 +
            // 12 + 1 = 25 px.
            retVal.Width += (font.Height * 4/5) + Margin * 3 + 1;
            return retVal;
        }

        public override Rectangle GetTextBounds(Rectangle cell, Font font)
        {
            // Skips the swatch and one margin so the text area matches where Paint draws text.
            cell.X += (font.Height * 4 / 5) + Margin + 1;
            cell.Width -= (font.Height * 4 / 5) + Margin + 1;
            return cell;
        }

        /// <summary>
        /// Paint the value.
        /// </summary>
        /// 
        /// <param name="g"></param>
        /// <param name="val"></param>
        /// <param name="bounds"></param>
        /// <param name="backBrush"></param>
        /// <param name="foreBrush"></param>
        /// <param name="font"></param>
        /// <param name="alignToRight"></param>
        /// <param name="rec"></param>
        public override void Paint(
            AbstractLayerRecord rec,
            object val,
            Graphics g,
            Rectangle bounds,
            Brush backBrush,
            Brush foreBrush,
            Font font,
            bool alignToRight)
        {
            if(val == null)
                return;

            // The swatch is four fifths of the font height, e.g. 12 px for a 15 px font.
            int iconsize = (font.Height*4/5);
            int margin = 1;
            
            string str;
            if(val == DBNull.Value)
            {
                icons_.Draw (g, bounds.X + margin, bounds.Y + margin, variesIcon_);
                str = byLayerText_;
            }
            else
            {
                Autodesk.AutoCAD.Colors.Color color = (Autodesk.AutoCAD.Colors.Color) val;
                // The swatch sits at the bottom-left of the cell, 1 px inside.
                Rectangle rcolor = new Rectangle(
                    bounds.X + margin,
                    bounds.Y + bounds.Height - margin - iconsize,
                    iconsize,
                    iconsize);

                using(Brush colorBrush = new SolidBrush(color.ColorValue))
                {
                    // The foreground fill forms a 1 px border once the inner rectangle is shrunk
                    // and filled with the layer color.
                    g.FillRectangle(foreBrush, rcolor);

                    rcolor.Inflate(-1, -1);
                    g.FillRectangle(colorBrush, rcolor);
                    str = color.ToString();
                }
            }

            // The text starts after the swatch plus a margin: 1 + 12 + 4 = 17 px for a 15 px font.
            margin += iconsize + Margin;

            bounds.X += margin;
            bounds.Width -= margin;

            DrawString(g, str, font, foreBrush, bounds);
        }

        /// <summary>
        /// Provides hover tooltip text for the value.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="bounds"></param>
        /// <returns></returns>
        public override string GetToolTipText(object val, ref Rectangle bounds)
        {
            // The tooltip area is narrowed by the cell height, roughly the swatch width.
            bounds.Width -= bounds.Height;

            if (val == null)         
                return null;

            if (val == DBNull.Value)
                return byLayerText_;

            return val.ToString();
        }

        int variesIcon_;
        ImageList icons_;
        string byLayerText_;
        #endregion
    };

    /// <summary>
    /// Description of a icon column.
    /// </summary>
    internal class IconPropertyPainter : LayerPropertyPainter
    {
        protected ImageList icons_;
        protected int onIcon_;
        protected int offIcon_;
        protected int nullIcon_;
        private bool alignLeft_;

        ///<summary>
        /// Constructor
        ///</summary>
        public IconPropertyPainter(ImageList icons, int onIcon, int offIcon, int nullIcon)
        {
            icons_ = icons;
            onIcon_ = onIcon;
            offIcon_ = offIcon;
            nullIcon_ = nullIcon;
            alignLeft_ = false;
        }

        public IconPropertyPainter(ImageList icons, int onIcon, int offIcon, int nullIcon, bool alignLeft)
        {
            icons_ = icons;
            onIcon_ = onIcon;
            offIcon_ = offIcon;
            nullIcon_ = nullIcon;
            alignLeft_ = alignLeft;
        }

        /// <summary>
        /// Provides size for painting
        /// </summary>
        /// <param name="val"></param>
        /// <param name="g"></param>
        /// <param name="font"></param>
        /// <returns></returns>
        public override SizeF MeasureItem(object val, Graphics g, Font font)
        {
            Size size = icons_.ImageSize;
            // Width pads the icon by a margin on each side; height is the icon's own.
            return new SizeF(size.Width + (Margin * 2), icons_.ImageSize.Height);
        }

        /// <summary>
        /// Paints the column value.
        /// </summary>
        /// 
        /// <param name="g"></param>
        /// <param name="val"></param>
        /// <param name="bounds"></param>
        /// <param name="backBrush"></param>
        /// <param name="foreBrush"></param>
        /// <param name="font"></param>
        /// <param name="alignToRight"></param>
        /// <param name="rec"></param>
        public override void Paint(AbstractLayerRecord rec, 
            object val,
            Graphics g, 
            Rectangle bounds, 
            Brush backBrush,
            Brush foreBrush, Font font, bool alignToRight)
        {
            int dx = 0;
            // Centered by default; left alignment keeps the offset at zero.
            if (!alignLeft_)
                dx = (bounds.Width - icons_.ImageSize.Width) / 2;
            // Nothing is drawn when a centered icon would not fit.
            if(dx < 0)
                return;

            int index = GetIcon(rec, val);
            // A negative index, returned for null, draws nothing.
            if(index >= 0)
                icons_.Draw(g, bounds.X + dx, bounds.Y, index);
        }

        /// <summary>
        /// Override for renderers to resolve icon index.
        /// </summary>
        /// <param name="rec"></param>
        /// <param name="val"></param>
        /// <returns></returns>
        protected virtual int GetIcon(AbstractLayerRecord rec, object val)
        {
            if (val == null)
                return -1;

            if (val == DBNull.Value)
                return nullIcon_;

            bool b = (bool) val;

            // Boolean values pick the on or off icon; DBNull picks the mixed-state icon.
            if (!b)
                return offIcon_;

            return onIcon_;
        }

        /// <summary>
        /// Icon columns have no tooltips.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="bounds"></param>
        /// <returns></returns>
        public override string GetToolTipText(object val, ref Rectangle bounds)
        {
            return null;
        }
    };

    /// <summary>
    /// Description of layer state icon columns.
    /// </summary>
    internal class StatusIconPropertyPainter : IconPropertyPainter
    {
        private int erasedIcon_;
        private int currentIcon_;

        public StatusIconPropertyPainter(ImageList icons, int onIcon, int offIcon, int nullIcon, int erasedIcon, int currentIcon)
            : base(icons, onIcon, offIcon, nullIcon)
        {
            erasedIcon_ = erasedIcon;
            currentIcon_ = currentIcon;
        }

        protected override int GetIcon(AbstractLayerRecord rec, object val)
        {
            if (val == null)
                return -1;

            if (val == DBNull.Value)
                return nullIcon_;

            // State codes: -1 erased, 0 off, 1 on, 2 current; other values show the mixed-state
            // icon.
            int state = (int)val;
            switch ((int)state)
            {
                case -1:
                    return erasedIcon_;

                case 2:
                    return currentIcon_;

                case 0:
                    return offIcon_;

                case 1:
                    return onIcon_;
            }

            return nullIcon_;
        }
    };

    /// <summary>
    /// Description of text-content columns.
    /// </summary>
    internal class TextPropertyPainter : LayerPropertyPainter
    {
        #region implementation
        private string noLayersToken_;
        private string variesToken_;
        private Brush readOnlyBrush_;
        private bool readOnly_;

        /// <summary>
        /// Constructor
        /// </summary>
        public TextPropertyPainter(bool readOnly)
        {
            noLayersToken_ = LocalResources.GetString("NoLayers");
            variesToken_ = LocalResources.GetString("Varies");
            readOnly_ = readOnly;

            if (readOnly_)
            {
                // Read-only columns always draw in the system gray text color, overriding the grid
                // foreground.
                readOnlyBrush_ = new SolidBrush(System.Drawing.Color.FromKnownColor (KnownColor.GrayText));
            }
        }

        /// <summary>
        /// Token to user when value varies by selected layers.
        /// </summary>
        public string VariesToken { get { return variesToken_; } }

        /// <summary>
        /// Token to user when there are no values (no selection).
        /// </summary>
        public string NoLayersToken { get { return noLayersToken_; } }

        /// <summary>
        /// Paint the column value in the grid cell.
        /// </summary>
        /// 
        /// <param name="g"></param>
        /// <param name="val"></param>
        /// <param name="bounds"></param>
        /// <param name="backBrush"></param>
        /// <param name="foreBrush"></param>
        /// <param name="font"></param>
        /// <param name="alignToRight"></param>
        /// <param name="rec"></param>
        public override void Paint(
            AbstractLayerRecord rec,
            object val, Graphics g, Rectangle bounds,
            Brush backBrush, Brush foreBrush, Font font,
            bool alignToRight)
        {
            string str;

            // DBNull means the selected layers differ; null means there are none.
            if (val == DBNull.Value)
                str = VariesToken;
            else if (val == null)
                str = NoLayersToken;
            else
                str = (string) val;

            if (readOnly_)
                foreBrush = readOnlyBrush_;
            
            DrawString(g, str, font, foreBrush, bounds);
        }

        /// <summary>
        /// Provides the on-hover tooltip for the column value.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="bounds"></param>
        /// <returns></returns>
        public override string GetToolTipText(object val, ref Rectangle bounds)
        {
            if (val == DBNull.Value)
                return VariesToken;

            if (val == null)
                return NoLayersToken;

            return (string) val;
        }

        /// <summary>
        /// Provides sizing context info when laying out a grid column.
        /// </summary>
        /// <param name="val"></param>
        /// <param name="g"></param>
        /// <param name="font"></param>
        /// <returns></returns>
        public override SizeF MeasureItem(object val, Graphics g, Font font)
        {
            string str;

            if (val == DBNull.Value)
                str = VariesToken;
            else if(val == null)
                str = NoLayersToken;
            else
                str = (string) val;

            SizeF retVal = g.MeasureString(str, font);

            // Adds a margin on each side of the measured text.
            retVal.Width += Margin * 2;
            return retVal;
        }

        #endregion
    };

    /// <summary>
    /// Description of lineweight columns.
    /// </summary>
    internal class LineWeightPropertyPainter : TextPropertyPainter
    {
        #region implementation

        private System.ComponentModel.TypeConverter converter_;

        public LineWeightPropertyPainter()
            : base(false)
        {
            converter_ = System.ComponentModel.TypeDescriptor.GetConverter(typeof(LineWeight));
        }

        public override void Paint(AbstractLayerRecord rec, 
            object val, 
            Graphics g, 
            Rectangle bounds, 
            Brush backBrush, 
            Brush foreBrush, 
            Font font, 
            bool alignToRight)
        {
            string str;
            if (val == DBNull.Value)
            {
                str = VariesToken;
            }
            else if (val == null)
            {
                str = NoLayersToken;
            }
            else
            {
                if (val is string)
                {
                    str = (string)val;
                }
                else
                {
                    int lw = (int)val;
                    // Numeric values are shown through the LineWeight type converter.
                    str = converter_.ConvertToString(val);
                }
                // A sample bar as thick as the lineweight is drawn, capped at the cell height and
                // a third of the width.
                int width = (val is string) ? 0 : LayerUtilities.LineWeightToPixel((LineWeight)val);
                if (width > bounds.Height) width = bounds.Height;
                int rectWidth = bounds.Width / 3;
                Rectangle rectangle = new Rectangle(bounds.X, bounds.Y + bounds.Height / 2 - width / 2, rectWidth, width);
                g.FillRectangle(foreBrush, rectangle);
                // Text begins 4 px past the bar; e.g. a 90 px cell gives a 30 px bar and text at
                // offset 34.
                bounds.X += rectWidth + 4;
                bounds.Width -= rectWidth + 4;
            }

            DrawString(g, str, font, foreBrush, bounds);
        }

        public override string GetToolTipText(object val, ref Rectangle bounds)
         {
            // Narrowed by the third used for the sample bar.
            bounds.Width -= bounds.Width / 3;
            if (val == DBNull.Value)
            {
                return VariesToken;
            }
            if (val == null)
            {
                return NoLayersToken;
            }
            if (val is string)
            {
                return (string)val;
            }
            int lw = (int)val;
            return converter_.ConvertToString(val);
        }

        public override SizeF MeasureItem (object val, Graphics g, Font font)
        {
            string str;
            if (val == DBNull.Value)
            {
                str = VariesToken;
            }
            else if (val == null)
            {
                str = NoLayersToken;
            }
            else if ( val is string )
            {
                str = (string)val;
            }
            else
            {
                int lw = (int)val;
                str = converter_.ConvertToString(val);
            }
            SizeF rc = g.MeasureString(str, font);
            // Extra width leaves room for the sample bar beside the text.
            rc.Width += 16 + 3 * font.Height / 2;
            return rc;
        }

        public override Rectangle GetTextBounds(Rectangle cell, Font font)
        {
            // Kept equal to Paint's bar layout so text bounds line up with the drawn text.
            int rectWidth = cell.Width / 3;
            cell.X += rectWidth + 4;
            cell.Width -= rectWidth + 4;
            return cell;
        }

        #endregion
    };

    /// <summary>
    /// Icon decorations for the plottable column.
    /// </summary>
    internal class PlottablePropertyPainter : IconPropertyPainter
    {
        #region implementation

        private int defLayerIcon_;

        public PlottablePropertyPainter(ImageList icons, int onIcon, int offIcon, int nullIcon, int defLayerIcon)
            : base (icons, onIcon, offIcon, nullIcon)
        {
            defLayerIcon_ = defLayerIcon;
        }

        protected override int GetIcon (AbstractLayerRecord rec, object val)
        {
            LayerRecord layerRecord = rec as LayerRecord;
            // The Defpoints layer always shows its own icon whatever its stored flag.
            if (layerRecord != null && SymbolUtilityServices.GetLayerDefpointsId(layerRecord.RealLayer.Database) == layerRecord.RealLayer.ObjectId)
                return defLayerIcon_;

            return base.GetIcon(rec, val);
        }
        #endregion
    };
}
