/*
 * Maps the grid column "IsLocked" to AbstractLayerRecord.IsLocked, casting each row object and
 * reading or assigning that property directly.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class IsLockedPropertyDescriptor : LayerPropertyDescriptor 
    {
		public IsLockedPropertyDescriptor() : base ("IsLocked")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).IsLocked;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).IsLocked = value;
		}
    }
}
