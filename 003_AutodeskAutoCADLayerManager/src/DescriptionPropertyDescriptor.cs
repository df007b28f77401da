/*
 * Maps the grid column "Description" to AbstractLayerRecord.Description; for LayerRecord rows a
 * blank description reads as the alternative text or an empty string.
 */
using System.Resources;
using System.ComponentModel;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class DescriptionPropertyDescriptor : LayerPropertyDescriptor 
    {
		public DescriptionPropertyDescriptor() : base ("Description")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).Description;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).Description = value;
		}
    }
}
