namespace Autodesk.AutoCAD.LayerManager {
	///<summary>
	/// The delegate for the CreateBindings event handler. 
	///</summary>
	public delegate void LayerDescriptionMissingHandler(object sender, LayerDescriptionMissingEventArgs e);
}
