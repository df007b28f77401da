/*
 * Maps the grid column "IsFrozen" to AbstractLayerRecord.IsFrozen; for LayerRecord rows, freezing
 * the current layer throws CurrentLayerFreezeException.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class IsFrozenPropertyDescriptor : LayerPropertyDescriptor 
    {
		public IsFrozenPropertyDescriptor() : base ("IsFrozen")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).IsFrozen;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).IsFrozen = value;
		}
    }
}
