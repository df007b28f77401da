using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.LayerTools
{
	/// <summary>
	/// Registers the layer tools with the host.
	/// </summary>
	public class Commands
	{
		[CommandMethod("LAYCUR")]
		public static void LayCur()
		{
			new CurOnThwLckUlkMch(LayerCommand.LAYCUR).CURSelecEntity();
		}

		[CommandMethod("LAYON")]
		public static void LayOn()
		{
			new CurOnThwLckUlkMch(LayerCommand.LAYON).ON_THWEntity();
		}

		[CommandMethod("LAYTHW")]
		public static void LayThw()
		{
			new CurOnThwLckUlkMch(LayerCommand.LAYTHW).ON_THWEntity();
		}

		[CommandMethod("LAYLCK")]
		public static void LayLck()
		{
			new CurOnThwLckUlkMch(LayerCommand.LAYLCK).LCK_ULKEntity();
		}

		[CommandMethod("LAYULK")]
		public static void LayUlk()
		{
			new CurOnThwLckUlkMch(LayerCommand.LAYULK).LCK_ULKEntity();
		}

		// LAYMCH may ask for the layer name by dialog; -LAYMCH always asks on the command line.
		[CommandMethod("LAYMCH")]
		public static void LayMch()
		{
			new CurOnThwLckUlkMch(LayerCommand.LAYMCH).MCH_SelectEntity(true);
		}

		[CommandMethod("-LAYMCH")]
		public static void LayMchCmdLine()
		{
			new CurOnThwLckUlkMch(LayerCommand.LAYMCH).MCH_SelectEntity(false);
		}
	}
}
