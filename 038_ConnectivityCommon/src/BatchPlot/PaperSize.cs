namespace Connectivity.Common.BatchPlot
{
	/// <summary>A sheet size in hundredths of an inch, with the printer's name for it.</summary>
	public class PaperSize
	{
		public PaperSize(double width, double height)
		{
			Width = width;
			Height = height;
		}

		public double Width { get; set; }
		public double Height { get; set; }
		public string PaperName { get; set; }

		public override string ToString()
		{
			return (PaperName ?? "") + " " + Width + " x " + Height;
		}
	}

	/// <summary>Whether two paper sizes are the same for a print.</summary>
	public delegate bool MatchPaperSize(PaperSize a, PaperSize b);
}
