/*
 * Holds a page's stamp settings: whether it prints, and its corner, orientation, size, colour and
 * font name. A new stamp is off and sits bottom right at Medium size in black Arial, with
 * Horizontal orientation, the enum's first value.
 */
namespace Connectivity.Common.BatchPlot
{
	/// <summary>The stamp printed in a corner of a page (file, location, date).</summary>
	public class Stamp
	{
		public enum StampLocation
		{
			/// <summary>
			/// DefaultPlotPreviewProvider places the Top values 2 pixels below the top edge and the
			/// Right values against the right edge.
			/// </summary>
			TopLeft,
			TopRight,
			BottomLeft,
			BottomRight
		}

		public enum StampOrientation
		{
			Horizontal,
			Landscape
		}

		public enum StampSize
		{
			Small,
			Medium,
			Large
		}

		public Stamp()
		{
			Location = StampLocation.BottomRight;
			Size = StampSize.Medium;
			Font = "Arial";
			Color = System.Drawing.Color.Black;
		}

		public bool Enabled { get; set; }
		public StampLocation Location { get; set; }
		public StampOrientation Orientation { get; set; }
		public StampSize Size { get; set; }
		public System.Drawing.Color Color { get; set; }
		public string Font { get; set; }
	}
}
