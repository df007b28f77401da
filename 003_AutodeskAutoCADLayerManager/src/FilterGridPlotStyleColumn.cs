/*
 * Button column for plot-style names whose editability is fixed when it is built. Edit passes
 * plotStyleMode in place of the grid's readOnly argument, so a true plotStyleMode disables both
 * the text box and the ellipsis button in every row.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{
	internal class FilterGridPlotStyleColumn : FilterGridButtonColumn
	{
		private bool plotStyleMode_;
	
		public FilterGridPlotStyleColumn(Type propType, string mappingName, string headerText, LayerPropertyPainter painter, LayerPropertyEditor ellipsesHandler, bool plotStyleMode) :
			base (propType, mappingName, headerText, painter, ellipsesHandler)
		{
			plotStyleMode_ = plotStyleMode;
		}

		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
			base.Edit (source, rowNum, bounds, plotStyleMode_, instantText, cellIsVisible);
		}
	}
}
