using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Connectivity.AutoCAD.Forms
{
	internal class Util
	{
		/// <summary>
		/// Change all buttons, groupboxes or labels on the parent to FlatStyle.System
		/// </summary>
		public static void SetFlatStyleSystem(Control parent)
		{
			// Recurses into every child, so controls inside panels and group boxes are restyled
			// too.
			foreach(Control ctl in parent.Controls)
			{
				if (ctl as ButtonBase != null)
				{
					((ButtonBase)ctl).FlatStyle = FlatStyle.System;
				}
				else if (ctl as GroupBox != null)
				{
					((GroupBox)ctl).FlatStyle = FlatStyle.System;
				}
				else if (ctl as Label != null)
				{
					((Label)ctl).FlatStyle = FlatStyle.System;
				}
				SetFlatStyleSystem(ctl);
			}
		}

        private const int _MCW_EM = 0x0008001F;
        private const int _EM_INVALID = 0x00000010;  // Invalid operation mask.

        [DllImport("msvcrt.dll", EntryPoint="_controlfp")]
        private static extern int _controlfp(int IN_New, int IN_Mask);

        public static void FixFPU()
        {
            // Only the invalid-operation bit is changed. It is set, which masks that exception,
            // and the other exception masks keep their current state. Without the C runtime
            // library (off Windows) the state is left as it is.
            try
            {
                _controlfp(_MCW_EM, _EM_INVALID);
            }
            catch (System.DllNotFoundException)
            {
            }
            catch (System.EntryPointNotFoundException)
            {
            }
        }
	}
}
