using System.IO;

namespace Connectivity.Common.BatchPlot
{
	/// <summary>One sheet (layout) of a file to print, with its printer, paper, setup, stamp and watermark.</summary>
	public class Page
	{
		public Page(FileInfo file, string sheet)
		{
			File = file;
			Sheet = sheet;
			Copies = 1;
			Setup = new PageSetup();
			Stamp = new Stamp();
			Watermark = new Watermark();
		}

		public FileInfo File { get; set; }
		public string Sheet { get; set; }

		/// <summary>The printer's name.</summary>
		public string Device { get; set; }
		public PaperSize Size { get; set; }
		public PageSetup Setup { get; set; }
		public int Copies { get; set; }
		public Stamp Stamp { get; set; }
		public Watermark Watermark { get; set; }

		/// <summary>The vault folder of the file ("$/..."), for the stamp.</summary>
		public string Location { get; set; }

		public string FileName
		{
			get { return File == null ? null : File.Name; }
		}

		public override string ToString()
		{
			return FileName + (string.IsNullOrEmpty(Sheet) ? "" : " - " + Sheet);
		}
	}
}
