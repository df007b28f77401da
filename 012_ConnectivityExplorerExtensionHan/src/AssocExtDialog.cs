using System.Drawing;
using System.Windows.Forms;
using Connectivity.Explorer.Framework;
using Connectivity.Common.BatchPlot;
using Connectivity.Services.Document;
using Connectivity.Explorer.Document;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;


using adsk = Autodesk.AutoCAD;

namespace Connectivity.Explorer.ExtensionHandlerAutocad
{
	/// <summary>
	/// Defines public enums that are used throughout this library.
	/// </summary>

	// Strings to identify the dependent file type
	public enum FileExtType
	{
		/// <summary>
		/// Numbering starts at 1, so a zeroed value matches no member.
		/// </summary>
		Xref = 1,		// From AutoCAD
		Image,			// From AutoCAD
		Dwf,			// From AutoCAD
		Dgn				// From AutoCAD
	}

	// Strings to identify the type of file, based on the extension
	public enum DwgFileType
	{
		/// <summary>
		/// Numbering starts at 1, so a zeroed value matches no member.
		/// </summary>
		Acad = 1,		// aDayInTheProject.dwg
		Ace,			// aDayInTheProject.ace
		Acm,			// aDayInTheProject.acm
		Mdt,			// aDayInTheProject.mdt
		Civil3d			// aDayInTheProject.ap5
	}

}
