/*
 * Maps the grid column "IsOn" to AbstractLayerRecord.IsOn; for LayerRecord rows this is the
 * inverse of the record's IsOff flag.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class IsOnPropertyDescriptor : LayerPropertyDescriptor
	{
		public IsOnPropertyDescriptor() : base ("IsOn")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).IsOn;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).IsOn = value;
		}
    }
}
