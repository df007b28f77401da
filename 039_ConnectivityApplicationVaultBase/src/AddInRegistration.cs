using System;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace Connectivity.Application.VaultBase
{
	/// <summary>
	/// The COM register and unregister functions of a 3D CAD host add-in: the add-in's class is
	/// entered under CLSID\{guid} with its name and description, and removed again.
	/// </summary>
	public class AddInRegistration
	{
		public static void RegisterInventorAddIn(Type t)
		{
			using (RegistryKey clsid = Registry.ClassesRoot.CreateSubKey(ClsidKey(t)))
			{
				clsid.SetValue(null, t.FullName);
				using (RegistryKey description = clsid.CreateSubKey("Description"))
					description.SetValue(null, t.FullName);
			}
		}

		public static void UnregisterInventorAddIn(Type t)
		{
			Registry.ClassesRoot.DeleteSubKeyTree(ClsidKey(t), false);
		}

		private static string ClsidKey(Type t)
		{
			return @"CLSID\" + t.GUID.ToString("B").ToUpperInvariant();
		}
	}
}
