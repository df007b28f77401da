using System;
using System.Collections.Generic;
using System.Drawing.Printing;

namespace Connectivity.Common.BatchPlot
{
	/// <summary>The installed printers and their paper sizes (System.Drawing.Printing), and the stamp text.</summary>
	public static class PrinterUtil
	{
		/// <summary>Letter, the size used when a printer reports none.</summary>
		private static readonly PaperSize Letter = new PaperSize(850, 1100);

		/// <summary>The host processes started for printing, by print handler type.</summary>
		public static readonly Dictionary<Type, uint> InventorPID = new Dictionary<Type, uint>();

		/// <summary>The default printer's name, or empty when none is installed.</summary>
		public static string DefaultPrinter
		{
			get
			{
				try
				{
					PrinterSettings settings = new PrinterSettings();
					return settings.IsValid ? settings.PrinterName : string.Empty;
				}
				catch (Exception)
				{
					return string.Empty;
				}
			}
		}

		public static bool IsPrinterInstalled(string name)
		{
			if (string.IsNullOrEmpty(name))
				return false;
			try
			{
				foreach (string printer in PrinterSettings.InstalledPrinters)
				{
					if (string.Equals(printer, name, StringComparison.OrdinalIgnoreCase))
						return true;
				}
			}
			catch (Exception)
			{
			}
			return false;
		}

		/// <summary>The device's default paper size; Letter when the device is unknown.</summary>
		public static PaperSize GetDefaultPaperSize(string device)
		{
			try
			{
				if (IsPrinterInstalled(device))
				{
					PrinterSettings settings = new PrinterSettings();
					settings.PrinterName = device;
					return ToPaperSize(settings.DefaultPageSettings.PaperSize);
				}
			}
			catch (Exception)
			{
			}
			return new PaperSize(Letter.Width, Letter.Height) { PaperName = "Letter" };
		}

		/// <summary>The device's paper size that match finds equal to size; size itself when the device has none.</summary>
		public static PaperSize GetPrinterCompatiblePaperSize(string device, PaperSize size, MatchPaperSize match)
		{
			try
			{
				if (IsPrinterInstalled(device))
				{
					PrinterSettings settings = new PrinterSettings();
					settings.PrinterName = device;
					foreach (System.Drawing.Printing.PaperSize candidate in settings.PaperSizes)
					{
						PaperSize paper = ToPaperSize(candidate);
						if (match(size, paper))
							return paper;
					}
				}
			}
			catch (Exception)
			{
			}
			return size;
		}

		/// <summary>The stamp text of a page: its vault location and file, the sheet, and the print date.</summary>
		public static string GetFormattedStamp(Page page)
		{
			string location = string.IsNullOrEmpty(page.Location) ? page.FileName : page.Location.TrimEnd('/') + "/" + page.FileName;
			string sheet = string.IsNullOrEmpty(page.Sheet) ? string.Empty : " (" + page.Sheet + ")";
			return location + sheet + " " + DateTime.Now.ToString("g");
		}

		private static PaperSize ToPaperSize(System.Drawing.Printing.PaperSize size)
		{
			PaperSize paper = new PaperSize(size.Width, size.Height);
			paper.PaperName = size.PaperName;
			return paper;
		}
	}
}
