/*
 * Maps the grid column "Color" to AbstractLayerRecord.Color, casting each row object and reading
 * or assigning that property directly.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class ColorPropertyDescriptor : LayerPropertyDescriptor 
    {
		public ColorPropertyDescriptor() : base ("Color")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).Color;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).Color = value;
		}
    }
}
