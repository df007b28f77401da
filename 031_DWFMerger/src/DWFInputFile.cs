/*
 * Wraps a native input-file object held by raw pointer, exposing its file name as a managed string
 * and freeing the name buffer and native object on dispose or finalization; Init forwards to
 * native setup.
 */
using System;
using System.Runtime.InteropServices;

namespace DWFMerger{
	public class DWFInputFile : IDisposable
	{
		internal unsafe global::DWFInputFile* m_pDWFInputFile;

		public WMParameters m_params;

		~DWFInputFile()
		{
			Dispose(false);
		}

		public unsafe String m_fileName
		{
			get { return new String( m_pDWFInputFile->m_fileName );}
			// Copies the value into ANSI memory on the HGlobal heap; disposal releases it with
			// FreeHGlobal.
			set { m_pDWFInputFile->m_fileName = (sbyte*) Marshal.StringToHGlobalAnsi(value).ToPointer();}
		}

		private unsafe void ReleaseNative()
		{
			Marshal.FreeHGlobal(new IntPtr(m_pDWFInputFile->m_fileName)); NativeMethods.delete(m_pDWFInputFile); m_pDWFInputFile = null;
		}

		public override unsafe String ToString() { return new String( m_pDWFInputFile->m_fileName );}

		protected virtual unsafe void Dispose(bool disposing)
		{
			// A null pointer marks an already released object, so a second Dispose or a later
			// finalizer does nothing.
			if (m_pDWFInputFile == null)
				return;

			if (disposing) 
			{
				Marshal.FreeHGlobal(new IntPtr(m_pDWFInputFile->m_fileName)); NativeMethods.delete(m_pDWFInputFile); m_pDWFInputFile = null;
			}
			else 
			{
				// Free your own state (unmanaged objects).
				ReleaseNative();
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}

	public class DWFSectionInfo
	{
		public double Width;
		public double Height;
		public int Unit;
		public String SectionName;
	}

	public sealed class DWFMergerWrapper
	{
		// Prevent instance creation
		private DWFMergerWrapper() {}

		public static void Init() {NativeMethods.Init();}
	}
}
