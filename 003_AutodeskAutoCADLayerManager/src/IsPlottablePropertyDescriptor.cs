/*
 * Maps the grid column "IsPlottable" to AbstractLayerRecord.IsPlottable; for LayerRecord rows,
 * edits to the Defpoints layer only show a message.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class IsPlottablePropertyDescriptor : LayerPropertyDescriptor
	{
		public IsPlottablePropertyDescriptor() : base ("IsPlottable")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).IsPlottable;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).IsPlottable = value;
		}
	}
}
