/*
 * Declares WMSize and WMPosition choices, each numbered explicitly from 1 to 3.
 */
namespace DWFMerger
{
		public enum WMSize { Large = 3, Medium = 2, Small = 1};
		public enum WMPosition { Border = 3, Horizontal = 2, Diagonal = 1 };
	

}
