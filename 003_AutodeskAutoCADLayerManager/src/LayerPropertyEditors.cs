/*
 * Supplies the value editors behind layer grid columns. Each takes the cell's current value by
 * reference. It returns true after replacing that value, or false to leave it unchanged.
 * DBNull.Value, which the painters show as a varying value, is turned into a starting default
 * before editing. Flag cells toggle in place. The other editors release mouse capture and open an
 * AutoCAD dialog with the by-block/by-layer entries turned off.
 */
using System;
using System.Windows.Forms;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Windows;

namespace Autodesk.AutoCAD.LayerManager
{
    /// <summary>
    /// Provider for values in layer grid rows.
    /// </summary>
    internal abstract class LayerPropertyEditor
    {
        /// <summary>
        /// Called to enter edit-mode for a value.
        /// </summary>
        /// <param name="owner"></param>
        /// <param name="current"></param>
        /// <returns></returns>
        public abstract bool Edit(IWin32Window owner, ref object current);
    }

    /// <summary>
    /// Editor implementation for flags columns.
    /// </summary>
    internal class TriStatePropertyEditor : LayerPropertyEditor
    {
        public override bool Edit (IWin32Window owner, ref object current)
        {
            // A varying flag becomes false; otherwise the value must be a bool and is flipped, so
            // true becomes false and false becomes true.
            if(current == DBNull.Value)
                current = false;
            else
                current = !(bool)current;
            // Always reports a change, so every toggle is applied.
            return true;
        }
    };

    /// <summary>
    /// Base editor implementation for dialog-style editing
    /// </summary>
    internal abstract class DialogPropertyEditor : LayerPropertyEditor
    {
        public override bool Edit(IWin32Window owner, ref object current)
        {
            ((Control)owner).Capture = false;
            return ShowDialog(owner, ref current);
        }

        public abstract bool ShowDialog(IWin32Window owner, ref object current);
    };

    /// <summary>
    /// Editor implementation for LineWeights.
    /// </summary>
    internal class LineWeightPropertyEditor :
        DialogPropertyEditor
    {
        #region implementation
        public override bool ShowDialog(IWin32Window owner, ref object valueBeingEdited)
        {
            // ByLineWeightDefault is the starting choice when the value varies across layers.
            LineWeight value = LineWeight.ByLineWeightDefault;
            if(valueBeingEdited != DBNull.Value)
                value = (LineWeight) valueBeingEdited;

            LineWeightDialog dlg = new LineWeightDialog();
            dlg.LineWeight = value;
            dlg.IncludeByBlockByLayer = false;

            // On cancel, valueBeingEdited is left untouched and false tells the caller nothing
            // changed.
            if(dlg.ShowDialog() == DialogResult.OK)
            {
                valueBeingEdited = dlg.LineWeight;
                return true;
            }
            return false;
        }
        #endregion
    }

    /// <summary>
    /// Editor implementation for PlotStyles.
    /// </summary>
    internal class PlotStylePropertyEditor :
        DialogPropertyEditor
    {
        #region implementation
        public override bool ShowDialog(IWin32Window owner, ref object valueBeingEdited)
        {
            // A varying value starts the dialog with no plot style name.
            string value = null;
            if(valueBeingEdited != DBNull.Value)
                value = (string) valueBeingEdited;

            PlotStyleDialog dlg = new PlotStyleDialog();
            dlg.IncludeByBlockByLayer = false;
            dlg.PlotStyle = value;

            if(dlg.ShowDialog() == DialogResult.OK)
            {
                valueBeingEdited = dlg.PlotStyle;
                return true;
            }
            return false;
        }
        #endregion
    }

    /// <summary>
    /// Editor for linetypes.
    /// </summary>
    internal class LinetypePropertyEditor :
        DialogPropertyEditor
    {
        #region implementation

        /// <summary>
        /// The cache maps between the names stored in grid cells and the object ids the linetype
        /// dialog works with.
        /// </summary>
        private LinetypeCache cache_;

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="cache"></param>
        public LinetypePropertyEditor(LinetypeCache cache)
        {
            cache_ = cache;
        }

        /// <summary>
        /// From DialogPropertyEditor.
        /// </summary>
        /// <param name="owner"></param>
        /// <param name="valueBeingEdited"></param>
        /// <returns></returns>
        public override bool ShowDialog(IWin32Window owner, ref object valueBeingEdited)
        {
            // A default ObjectId is used when the value varies or when the cache returns null for
            // the name.
            ObjectId value = new ObjectId();
            if(valueBeingEdited != DBNull.Value)
            {
                object val2 = cache_.MapNameToObjectId((string)valueBeingEdited);
                if(val2 != null)
                    value = (ObjectId)val2;
            }

            LinetypeDialog dlg = new LinetypeDialog();
            dlg.Linetype = value;
            dlg.IncludeByBlockByLayer = false;

            if(dlg.ShowDialog() == DialogResult.OK)
            {
                // The chosen id is mapped back to a name, so the cell keeps holding a string.
                valueBeingEdited = cache_.MapObjectIdToName(dlg.Linetype);
                return true;
            }
            return false;
        }
        #endregion
    };

    /// <summary>
    /// Editor implementation for color columns.
    /// </summary>
    internal class ColorPropertyEditor :
        DialogPropertyEditor
    {
        #region implementation
        public override bool ShowDialog(IWin32Window owner, ref object valueBeingEdited)
        {
            // The as cast yields null for DBNull.Value or any non-Color value, which then falls
            // back to a ByLayer color.
            Color value = valueBeingEdited as Color;
            if (value == null)
                value = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByLayer, 0);

            Autodesk.AutoCAD.Windows.ColorDialog dlg = new Autodesk.AutoCAD.Windows.ColorDialog();
            dlg.IncludeByBlockByLayer = false;
            // Shows the ACI, true-color and color-book tabs.
            dlg.SetDialogTabs(Autodesk.AutoCAD.Windows.ColorDialog.ColorTabs.ACITab | Autodesk.AutoCAD.Windows.ColorDialog.ColorTabs.TrueColorTab | Autodesk.AutoCAD.Windows.ColorDialog.ColorTabs.ColorBookTab);
            dlg.Color = value;

            if(dlg.ShowDialog() == DialogResult.OK)
            {
                // The dialog's Color object replaces the cell value directly.
                valueBeingEdited = dlg.Color;
                return true;
            }
            return false;
        }

        #endregion
    }
}
