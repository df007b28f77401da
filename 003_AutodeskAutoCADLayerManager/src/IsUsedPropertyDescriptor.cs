/*
 * Maps the grid column "IsUsed" to AbstractLayerRecord.IsUsed; for LayerRecord rows the setter
 * throws InvalidOperationException, so only reads succeed.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class IsUsedPropertyDescriptor : LayerPropertyDescriptor 
    {
        public IsUsedPropertyDescriptor() : base ("IsUsed")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).IsUsed;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).IsUsed = value;
		}
    }
}
