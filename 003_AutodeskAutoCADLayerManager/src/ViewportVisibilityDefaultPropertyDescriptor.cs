/*
 * Maps the grid column "ViewportVisibilityDefault" to
 * AbstractLayerRecord.ViewportVisibilityDefault; for LayerRecord rows it reads and writes the
 * layer record's own flag.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class ViewportVisibilityDefaultPropertyDescriptor : LayerPropertyDescriptor 
    {
		public ViewportVisibilityDefaultPropertyDescriptor() : base ("ViewportVisibilityDefault")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).ViewportVisibilityDefault;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).ViewportVisibilityDefault = value;
		}
    }
}
