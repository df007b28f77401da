/*
 * Describes how batch plotting works with a file's printable pages and with the vault file
 * versions related to or referenced by a list of versions. VaultPage extends the common page with
 * the vault file version its local file came from. Code that later plots or looks up related
 * versions can then reach that version directly.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Connectivity.Services.Document;

namespace Connectivity.Common.BatchPlot
{
	/// <summary>"document.batchplot": the pages of a file, and their printing.</summary>
	public interface IPrintHandler
	{
		void Print(Page page);
		bool Supports(PrintHandlerCapabilities capability);
		List<Page> Pages(FileInfo file);
		Type GetPlotPreviewProvider(Page page);
		Dictionary<FileVersion, List<FileVersion>> GetRelatedFiles(List<FileVersion> files, bool useRelatedDwf);
		Dictionary<FileVersion, List<FileVersion>> GetReferencedFiles(List<FileVersion> files, bool useRelatedDwf);
	}
}

namespace Connectivity.Explorer.BatchPlot
{
	/// <summary>A page of a vault file version.</summary>
	public class VaultPage : Connectivity.Common.BatchPlot.Page
	{
		public VaultPage(FileInfo file, string sheet, FileVersion fileVersion)
			: base(file, sheet)
		{
			FileVersion = fileVersion;
		}

		public FileVersion FileVersion { get; set; }
	}
}
