using System.Runtime.InteropServices;

namespace Connectivity.CVC.Forms
{
	public class Util
	{
	   // define the constants used in the call
	   const int _MCW_EM   = 0x0008001F;     
	   const int _EM_INVALID   = 0x00000010; 
		[DllImport("msvcrt.dll",EntryPoint="_controlfp",CallingConvention=System.Runtime.InteropServices.CallingConvention.Cdecl)]
		private static extern int _controlfp(int IN_New, int IN_Mask);

		public static void FixFPU()
		{
			// The exception-mask bits are passed as the new value and _EM_INVALID as the mask, so
			// only the invalid-operation setting is changed. Off Windows the C runtime has no
			// _controlfp, and there is nothing to fix.
			try { _controlfp(_MCW_EM,_EM_INVALID); }
			catch (System.DllNotFoundException) { }
			catch (System.EntryPointNotFoundException) { }
		}
	}

}
