/*
 * Maps the grid column "LinetypeName" to AbstractLayerRecord.LinetypeName; for LayerRecord rows
 * names resolve through the manager's linetype cache.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class LinetypeNamePropertyDescriptor : LayerPropertyDescriptor 
    {
		public LinetypeNamePropertyDescriptor() : base ("LinetypeName")
		{
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).LinetypeName;
		}

		public override void SetValue(object component, object value)
		{
			((AbstractLayerRecord)component).LinetypeName = value;
		}
    }
}
