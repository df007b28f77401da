/*
 * Loads the text used for cloaked items once, in a static constructor, from the assembly's
 * embedded resources; if loading throws, the string stays empty and the exception goes to
 * Trace.Fail.
 */
using System;
using System.Resources;
using System.Diagnostics;
using System.Reflection;

namespace Connectivity.Document.Objects
{
	public class ObjectResources
	{
		static public readonly string CloakedString;
		static ObjectResources()
		{
			CloakedString = "";
			try
			{
				ResourceManager rm = new ResourceManager("Connectivity.Document.Objects.ObjectResources",
					Assembly.GetExecutingAssembly());

				CloakedString = rm.GetString("Cloaked");
				rm = null;
			}
			catch(Exception ex)
			{
				Trace.Fail(ex.Message, ex.ToString());
			}
		}
	}
}
