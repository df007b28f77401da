/*
 * Specializes the text column for editing names. It turns on the editor's special handling of
 * commas. It refuses to start a rename on a dependent layer, on layer zero, or on a filter that
 * does not allow renaming. It leaves the check of a typed name to the record at the edited row of
 * the manager's current view.
 */
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.LayerManager
{
    /// <summary>
    /// Grid column which handles 'names' (layers, filters).
    /// </summary>
    internal class LayerGridNameColumn :
        LayerGridTextColumn
    {
        private LayerViewManager mgr_;
        
        /// <summary>
        /// Constructor
        /// </summary>
        internal LayerGridNameColumn(
            LayerViewManager mgr,
            string mappingName,
            string headerText,
            LayerPropertyPainter view)
            : base(mappingName, headerText, view)
        {
            mgr_ = mgr;
            // With commas special, a typed comma commits the edit and then clicks the new-layer
            // menu item (see LayerGridTextBox.ProcessCmdKey).
            editor_.CommaIsSpecial = true;
        }

        protected override bool OnBeginEdit (CurrencyManager source, int rowNum)
        {
            LayerRecord layerRecord = source.List[rowNum] as LayerRecord;
            // Both casts use as, so each is null when the row is not of that type; a row of
            // neither type falls through to allowing the edit.
            LayerFilterProxy filterProxy = source.List[rowNum] as LayerFilterProxy;
            if (layerRecord != null)
            {
                // don't allow rename of dependent layers or layer zero
                if (layerRecord.RealLayer.IsDependent || SymbolUtilityServices.GetLayerZeroId(layerRecord.RealLayer.Database) == layerRecord.RealLayer.ObjectId)
                {
                    // Only the layer case tells the user why; a filter that refuses renaming below
                    // just returns false silently.
                    LayerViewManager.ShowMessage(LocalResources.GetString("IDS_NOM_LAYER_NAME_INVALID"));
                    return false;
                }
            }

            if (filterProxy != null && !filterProxy.RealFilter.AllowRename)
                return false;
            return true;
        }

        protected override bool OnValidating(string value)
        {
            // The row is looked up in the manager's current view, not through the CurrencyManager
            // used in OnBeginEdit; returning false makes the column cancel the editor's Validating
            // event.
            AbstractLayerRecord recordBeingEdited = (AbstractLayerRecord)mgr_.CurrentView[RowBeingEdited];
            if (recordBeingEdited.ValidateName(value))
                return true;

            return false;
        }
    };
}
