/*
 * Maps the grid column "ViewportVisibilityCurrent" to
 * AbstractLayerRecord.ViewportVisibilityCurrent; for LayerRecord rows this is the layer's frozen
 * state in the current viewport.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class ViewportVisibilityCurrentPropertyDescriptor : LayerPropertyDescriptor 
    {
		public ViewportVisibilityCurrentPropertyDescriptor() : base ("ViewportVisibilityCurrent")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).ViewportVisibilityCurrent;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).ViewportVisibilityCurrent = value;
		}
    }
}
