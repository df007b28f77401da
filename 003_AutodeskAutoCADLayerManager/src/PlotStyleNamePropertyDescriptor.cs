/*
 * Maps the grid column "PlotStyleName" to AbstractLayerRecord.PlotStyleName, refusing edits when
 * the database's plot style mode is set.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerManager
{

	internal class PlotStyleNamePropertyDescriptor : LayerPropertyDescriptor 
    {
		private bool m_readOnly;

		public PlotStyleNamePropertyDescriptor() : base ("PlotStyleName")
		{
			// Read once at construction, so a later mode change in the database is not picked up
			// by this instance.
			m_readOnly = LayerViewManager.Current.CurrentDatabase.PlotStyleMode;
		}

		public override object GetValue(object component)
		{
			return ((AbstractLayerRecord)component).PlotStyleName;
		}

		public override void SetValue(object component, object value)
		{
			if (!m_readOnly)
				((AbstractLayerRecord)component).PlotStyleName = value;
		}

		public override bool IsReadOnly 
		{
			get { return m_readOnly; }
		}
    }
}
