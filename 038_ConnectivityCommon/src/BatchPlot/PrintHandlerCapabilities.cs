/*
 * Lists the features a print handler may offer, such as stamps, watermarks, sheet listing,
 * previews and setup choices. The members have consecutive values from 0, so each names one
 * feature and is not a bit flag.
 */
namespace Connectivity.Common.BatchPlot
{
	/// <summary>What a print handler can do, asked through IPrintHandler.Supports.</summary>
	public enum PrintHandlerCapabilities
	{
		AttachStamp,
		ColorSetup,
		CopiesSetup,
		EnumSheets,
		MergeStampValues,
		MergeStampValuesProperties,
		MergeStamps,
		MergeWatermarks,
		PlotPreview,
		ReferencedFiles,
		RelatedFiles,
		ScaleSetup,
		Send3DToWeb,
		Sheets,
		SizeSetup,
		StampLayer,
		SupportArbitraryScale,
		SupportAuto,
		SupportColor,
		SupportDefaultPrinter,
		SupportLandscape,
		SupportMonochrome,
		SupportPortrait,
		SupportScaleToFitWhenScaling,
		SupportStamp,
		SupportWatermark
	}
}
