using System;
using System.Runtime.InteropServices;

namespace Connectivity.Core.Util
{
	/// <summary>
	/// Wrapper class to call kernel32.dll functions
	/// </summary>
	public class Kernel32
	{
		/// <summary>
		/// Closes the handle.
		/// </summary>
		/// <param name="handle">The handle.</param>
		/// <returns>Success or failure</returns>
		[DllImport("kernel32.dll", CharSet = CharSet.Auto)]
		public static extern bool CloseHandle(IntPtr handle);

        /// <summary>
        /// Returns disk cluster/sector information pertaining to given drive
        /// http://msdn.microsoft.com/en-us/library/cc542877
        /// </summary>
        /// <param name="lpRootPathName">Drive letter to examine</param>
        /// <param name="lpSectorsPerCluster">Number of sectors per cluster</param>
        /// <param name="lpBytesPerSector">Number of bytes per sector</param>
        /// <param name="lpNumberOfFreeClusters">Number of free clusters on drive</param>
        /// <param name="lpTotalNumberOfClusters">Total number of clusters on drive</param>
        /// <returns>Success or failure</returns>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern bool GetDiskFreeSpace( 
			string lpRootPathName, 
			out uint lpSectorsPerCluster,  
			out uint lpBytesPerSector,  
			out uint lpNumberOfFreeClusters,  
			out uint lpTotalNumberOfClusters 
			);
	}
}
