/*
 * Draws a white bitmap whose longer side is maxPixels, scaled from the page's paper size, with a
 * border and the enabled watermark and stamp texts. When the page has no size, the device's
 * default paper size from PrinterUtil is used.
 */
using System.Drawing;
using System.Drawing.Printing;

namespace Connectivity.Common.BatchPlot
{
	/// <summary>
	/// The preview of a page when its handler has none of its own: the sheet outline at the
	/// page's paper size and orientation, with the stamp and watermark texts where they print.
	/// </summary>
	public class DefaultPlotPreviewProvider
	{
		public Bitmap GetPreview(Page page, int maxPixels)
		{
			PaperSize size = page.Size ?? PrinterUtil.GetDefaultPaperSize(page.Device);
			double w = size.Width, h = size.Height;
			// Swaps the sides when the orientation disagrees with the paper's shape. For example,
			// Letter 850 x 1100 set to Landscape becomes 1100 x 850. Auto and Portrait count as
			// not landscape, so a wide sheet is turned upright.
			if ((page.Setup.Orientation == PageSetup.SetupOrientation.Landscape) != (w > h))
			{
				double t = w; w = h; h = t;
			}
			// With maxPixels 200 and a 1100 x 850 sheet, the scale is 200/1100, which gives a 200
			// x 154 bitmap. Math.Max keeps each side at least one pixel.
			double scale = maxPixels / System.Math.Max(w, h);
			Bitmap bitmap = new Bitmap(System.Math.Max(1, (int)(w * scale)), System.Math.Max(1, (int)(h * scale)));
			using (Graphics g = Graphics.FromImage(bitmap))
			{
				g.Clear(Color.White);
				// Width - 1 and Height - 1 keep the right and bottom border lines inside the
				// bitmap.
				g.DrawRectangle(Pens.Black, 0, 0, bitmap.Width - 1, bitmap.Height - 1);
				using (Font font = new Font(FontFamily.GenericSansSerif, 8))
				{
					if (page.Watermark.Enabled)
					{
						using (Brush brush = new SolidBrush(page.Watermark.Color))
							g.DrawString(page.Watermark.Text, font, brush, bitmap.Width / 4, bitmap.Height / 2);
					}
					if (page.Stamp.Enabled)
					{
						string text = PrinterUtil.GetFormattedStamp(page);
						SizeF textSize = g.MeasureString(text, font);
						bool right = page.Stamp.Location == Stamp.StampLocation.TopRight || page.Stamp.Location == Stamp.StampLocation.BottomRight;
						bool bottom = page.Stamp.Location == Stamp.StampLocation.BottomLeft || page.Stamp.Location == Stamp.StampLocation.BottomRight;
						using (Brush brush = new SolidBrush(page.Stamp.Color))
							g.DrawString(text, font, brush, right ? bitmap.Width - textSize.Width - 2 : 2, bottom ? bitmap.Height - textSize.Height - 2 : 2);
					}
				}
			}
			return bitmap;
		}
	}
}
