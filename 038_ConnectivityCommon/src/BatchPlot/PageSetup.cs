/*
 * Holds how a page is printed: its scale choice, orientation and colour mode, as plain settable
 * values, along with the enumerations that list their choices. A new setup uses Fit scale, Auto
 * orientation, Color mode and a ScalePercentage of 100.
 */
namespace Connectivity.Common.BatchPlot
{
	/// <summary>How a page is laid on the sheet: scale, orientation and colour.</summary>
	public class PageSetup
	{
		public enum SetupOrientation
		{
			/// <summary>
			/// DefaultPlotPreviewProvider draws Auto the same as Portrait, with the longer side
			/// upright.
			/// </summary>
			Auto,
			Landscape,
			Portrait
		}

		public enum SetupColor
		{
			None,
			Color,
			BlackLine,
			BlackWhite,
			Grayscale,
			Monochrome
		}

		public enum SetupScale
		{
			Custom,
			Fit,
			SizeToFit,
			Scale1_1,
			Scale1_2,
			Scale1_4,
			Scale1_8,
			Scale1_10,
			Scale1_16,
			Scale1_20,
			Scale1_30,
			Scale1_40,
			Scale1_50,
			Scale1_100,
			Scale2_1,
			Scale4_1,
			Scale8_1,
			Scale10_1,
			Scale100_1,
			ScaleToOne,
			ScaleToTwo,
			ScaleToFour,
			ScaleToEight,
			ScaleToTen,
			ScaleToOneTwo,
			ScaleToOneFour,
			ScaleToOneEight,
			ScaleToOneTen,
			ScaleToOneSixteen,
			ScaleToOneTwenty,
			ScaleToOneThirty,
			ScaleToOneFourty,
			ScaleToOneFifty,
			ScaleToOneHundred
		}

		public PageSetup()
		{
			Scale = SetupScale.Fit;
			Orientation = SetupOrientation.Auto;
			Color = SetupColor.Color;
			ScalePercentage = 100;
		}

		public SetupScale Scale { get; set; }
		public SetupOrientation Orientation { get; set; }
		public SetupColor Color { get; set; }

		/// <summary>The scale in percent when Scale is Custom.</summary>
		public double ScalePercentage { get; set; }
	}
}
