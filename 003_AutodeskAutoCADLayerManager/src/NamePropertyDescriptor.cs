/*
 * Maps the grid column "Name" to AbstractLayerRecord.Name, casting each row object and reading or
 * assigning that property directly.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class NamePropertyDescriptor : LayerPropertyDescriptor 
    {
        public NamePropertyDescriptor() : base ("Name")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).Name;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).Name = value;
		}
    }
}
