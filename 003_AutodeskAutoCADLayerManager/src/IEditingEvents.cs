using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager {
	///<summary>
	///Handler for mouse/keyboard events in a control
	///</summary>
	internal interface IEditingEvents
	{
		/// <summary>
		/// mouseUp tells whether the edit came from a mouse release or a key.
		/// </summary>
		bool EditValue(CurrencyManager dataSource, int rowNum, bool mouseUp);
		int RowBeingEdited {get;}
	}
}
