/*
 * Adapts one AutoCAD LayerTableRecord to the object-typed properties the layer grid binds to. Each
 * setter casts the incoming value, compares it with the record's current value and, only on a real
 * change, opens the record for write, assigns it and raises the matching On...Changed
 * notification. Several members consult LayerViewManager.Current: the current layer cannot be
 * frozen, turning it off asks the user first, and viewport visibility, linetype names and blank
 * descriptions are resolved through the manager.
 */
using System;
using System.Resources;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.LayerManager 
{

	using System.Windows.Forms;

	internal class LayerRecord : AbstractLayerRecord
	{
		/// <summary>
		/// The wrapped record; every property reads and writes it, and it is set only by the
		/// constructor.
		/// </summary>
		private LayerTableRecord realLayer_;

		public LayerRecord(LayerTableRecord ltr)
		{
			realLayer_ = ltr;
		}

		public LayerTableRecord RealLayer
		{
			get { return realLayer_; }
		}

		//
		//  Description 
        //      if the realLayer is not opened for writing,  openforwrite
        //
		private void AssertWriteEnabled()
		{
			// Called by setters only after a change is detected, so an unchanged value never
			// upgrades the record to write mode; the GetObject call needs an active transaction on
			// the record's database.
			if (!RealLayer.IsWriteEnabled)
				RealLayer.Database.TransactionManager.GetObject(RealLayer.ObjectId,
                                                                OpenMode.ForWrite, false);
		}

		public override object Name 
		{
			get { return RealLayer.Name; }
			set 
			{
				// Trimming happens before the comparison, so "  Walls " against "Walls" is no
				// change; the comparison is case-sensitive, so "walls" to "Walls" is a rename.
				string strNew = ((string)value).Trim();
				if (string.Compare(RealLayer.Name, strNew, false) != 0) 
				{
					AssertWriteEnabled();
                    RealLayer.Name = strNew;
                    OnNameChanged();
				}
			}
		}

		public override object IsFrozen 
		{
			get { return RealLayer.IsFrozen; }
			set 
			{
				// Only freezing is refused for the current layer; a false value (thaw) passes
				// through to the normal compare-and-assign path.
				if ((bool)value && this == LayerViewManager.Current.CurrentLayer) 
				{
					throw new CurrentLayerFreezeException(LocalResources.GetString("IDS_NOM_LAYER_FREEZE_CURRENT"), value);
				}
				bool bValue = (bool)value;
				if (RealLayer.IsFrozen != bValue) 
				{
					AssertWriteEnabled();
                    RealLayer.IsFrozen = bValue;
                    OnIsFrozenChanged();
				}
			}
		}

		public override object IsOn
		{
			get { return !RealLayer.IsOff; }
			set
			{
				// bValue is the IsOff value to store: a value of true (on) gives bValue false.
				bool bValue = !(bool)value;
				if (RealLayer.IsOff != bValue) 
				{
					// Only turning the current layer off prompts; a Yes answer throws
					// CurrentLayerOffAbortedException and leaves the layer untouched, any other
					// answer lets it go off.
					if (bValue && this == LayerViewManager.Current.CurrentLayer)
					{
						if (DialogResult.Yes == LayerViewManager.ShowMessage(LocalResources.GetString("InfoCurrentLayerTurnedOff"),
							                                            MessageBoxButtons.YesNo))
						{
							throw new CurrentLayerOffAbortedException(value);
						}
					}
					AssertWriteEnabled();
					RealLayer.IsOff = bValue;
                    OnIsOnChanged();
				}
			}
		}

		public override object ViewportVisibilityDefault
		{
			get { return RealLayer.ViewportVisibilityDefault; }
			set 
			{
				bool bValue = (bool)value;
				if (RealLayer.ViewportVisibilityDefault != bValue)
				{
					AssertWriteEnabled();
				    RealLayer.ViewportVisibilityDefault = bValue;
                    OnViewportVisibilityDefaultChanged();
				}
			}
		}

		public override object ViewportVisibilityCurrent
		{
			get 
			{
				// The viewport is fetched from the manager on every read, so the value follows
				// whichever viewport is current; true means the layer is frozen there.
				ViewportProxy actVp = LayerViewManager.Current.CurrentViewport;
				return actVp.IsLayerFrozen(RealLayer);
			}
			set 
			{
				bool bValue = (bool)value;
				// No AssertWriteEnabled here: the change goes through the ViewportProxy rather
				// than through the layer record itself.
				if ((bool)ViewportVisibilityCurrent != bValue)
                {
	                ViewportProxy actVp = LayerViewManager.Current.CurrentViewport;
    
				    if (bValue)
                        actVp.FreezeLayer(RealLayer);
                    else
                        actVp.ThawLayer(RealLayer);
                    OnViewportVisibilityCurrentChanged();
				}
			}
		}

		public override object IsLocked
		{
			get { return RealLayer.IsLocked; }
			set 
			{
				bool bValue = (bool)value;
				if (RealLayer.IsLocked != bValue) // value changed
				{
					AssertWriteEnabled();
				    RealLayer.IsLocked = bValue;
                    OnIsLockedChanged();
				}
			}
		}

		public override object Color
		{
			get { return RealLayer.Color; }
			set 
			{
				Color valueToSet = (Color)value;
				if (RealLayer.Color != valueToSet)
				{
					AssertWriteEnabled();
                    RealLayer.Color = valueToSet;
                    OnColorChanged();
				}
			}
		}

		public override object LinetypeName
		{
			get 
			{
                return LayerViewManager.Current.LinetypeCache.MapObjectIdToName(RealLayer.LinetypeObjectId);
            }
			set 
			{
				string strNew = (string)value;
				// Linetypes are compared by name, case-insensitively, and mapped in both
				// directions through the manager's LinetypeCache, so "CONTINUOUS" against
				// "Continuous" writes nothing.
				if (string.Compare((string)LinetypeName, strNew, true) != 0)
				{
					AssertWriteEnabled();
                    RealLayer.LinetypeObjectId = (ObjectId)LayerViewManager.Current.LinetypeCache.MapNameToObjectId(strNew);
                    OnLinetypeNameChanged();
				}
			}
		}

		public override object IsPlottable
		{
			get { return RealLayer.IsPlottable; }
			set
			{
                // The Defpoints layer's plot flag is never changed: the message is shown and the
                // setter returns without writing or raising a notification.
                if (SymbolUtilityServices.GetLayerDefpointsId(RealLayer.Database) == RealLayer.ObjectId)
                {
					LayerViewManager.ShowMessage(LocalResources.GetString("IDS_NOM_LAYER_DEFPOINTS")); 
                    return;
                }

				bool bValue = (bool)value;
				if (RealLayer.IsPlottable != bValue)
				{
					AssertWriteEnabled();
                    RealLayer.IsPlottable = bValue;
                    OnIsPlottableChanged();
				}
			}
		}

		public override object LineWeight
		{
			get { return RealLayer.LineWeight; }
			set 
			{
				LineWeight valueToSet = (LineWeight)value;
				if (RealLayer.LineWeight != valueToSet) 
				{
					AssertWriteEnabled();
                    RealLayer.LineWeight = valueToSet;
                    OnLineWeightChanged();
				}
			}
		}


		public override object PlotStyleName
		{
			get { return RealLayer.PlotStyleName; }
			set 
			{
				string strNew = (string)value;
				// Case-insensitive, so a change of letter case alone is not written.
				if (string.Compare(RealLayer.PlotStyleName, strNew, true) != 0) 
				{
					AssertWriteEnabled();
                    RealLayer.PlotStyleName = strNew;
                    OnPlotStyleNameChanged();
				}
			}
		}

        public override object Description
        {
            get 
			{
				string layerDescription = RealLayer.Description;
				// Null or whitespace-only descriptions fall back to the manager's alternative
				// text, else to an empty string, so this getter never returns null.
				if (layerDescription == null || (layerDescription != null && layerDescription.Trim().Length==0))
				{
					string alternativeDescription = LayerViewManager.GetAlternativeDescription(this);
					if (alternativeDescription != null)
						return alternativeDescription;
						
					return string.Empty;		// return an empty string
				}
				
				return layerDescription;
            }
            set 
            { 
				string strNew = (string)value;
				// The comparison is against the displayed description, so assigning exactly the
				// alternative text shown for a blank layer counts as no change and writes nothing.
				if (string.Compare((string) Description, strNew) != 0)
				{
					AssertWriteEnabled();
                    RealLayer.Description = strNew;
                    OnDescriptionChanged();
				}
            }
        }
        
		public override object IsUsed
		{
			get 
			{
				// Order matters: erased beats current beats used, so the current layer reports
				// Current even when it holds objects.
				if (RealLayer.IsErased)
					return IsUsedState.Erased;
				else if (LayerViewManager.Current.CurrentLayer == this)
					return IsUsedState.Current;
				else if (RealLayer.IsUsed)
					return IsUsedState.Used;
				else
					return IsUsedState.NotUsed;
			}
			// IsUsed is derived state and cannot be assigned.
			set { throw new InvalidOperationException(); }
		}

		public override bool IsErased
		{
			get { return RealLayer.IsErased; }
			set {
				// Both erasing and un-erasing require AllowErase to be true.
				if (!AllowErase)
					throw new InvalidOperationException();
				bool bValue = value;
				if (RealLayer.IsErased != bValue) 
				{
					AssertWriteEnabled();
					RealLayer.Erase(bValue);
                    OnIsErasedChanged();
				}
			}
		}

		public override bool AllowErase
		{
			get
			{
                LayerTableRecord layer   = RealLayer;
                Database         layerDb = layer.Database;
                // Erasing is allowed only for a layer that is not layer 0, not Defpoints, not the
                // current layer, not dependent and not in use.
                if (SymbolUtilityServices.GetLayerZeroId(layerDb) == layer.ObjectId ||
                    SymbolUtilityServices.GetLayerDefpointsId(layerDb) == layer.ObjectId ||
				    layer == LayerViewManager.Current.CurrentLayer.RealLayer ||
				    layer.IsDependent || 
				    layer.IsUsed)
					return false;
				else
					return true;
			}
		}
	}
}
