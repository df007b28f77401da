/*
 * Holds a page's watermark settings: its text, whether it prints, and its placement, orientation,
 * size, colour and font name. A new watermark is off with empty text and is placed Diagonal at
 * Large size in light grey Arial, with Diagonal orientation.
 */
namespace Connectivity.Common.BatchPlot
{
	/// <summary>A text printed across a page.</summary>
	public class Watermark
	{
		public enum WatermarkLocation
		{
			Center,
			Diagonal
		}

		public enum WatermarkOrientation
		{
			Diagonal,
			Landscape
		}

		public enum WatermarkSize
		{
			Small,
			Medium,
			Large
		}

		public Watermark()
		{
			Location = WatermarkLocation.Diagonal;
			Size = WatermarkSize.Large;
			Font = "Arial";
			Color = System.Drawing.Color.LightGray;
			Text = string.Empty;
		}

		public bool Enabled { get; set; }
		public string Text { get; set; }
		public WatermarkLocation Location { get; set; }
		public WatermarkOrientation Orientation { get; set; }
		public WatermarkSize Size { get; set; }
		public System.Drawing.Color Color { get; set; }
		public string Font { get; set; }
	}
}
