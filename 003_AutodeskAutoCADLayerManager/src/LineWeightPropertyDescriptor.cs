/*
 * Maps the grid column "LineWeight" to AbstractLayerRecord.LineWeight; for LayerRecord rows the
 * assigned value must be a LineWeight.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class LineWeightPropertyDescriptor : LayerPropertyDescriptor 
    {
		public LineWeightPropertyDescriptor() : base ("LineWeight")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).LineWeight;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).LineWeight = value;
		}
    }
}
