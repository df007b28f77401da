/*
 * Loads assemblies the runtime cannot resolve from a same-named .dll beside the executing
 * assembly; creating an instance hooks this handler into the current domain.
 */
using System;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;


class AssemblyResolve{

 public AssemblyResolve(){

 AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(currentDomain_AssemblyResolve );
 
 }

 private Assembly currentDomain_AssemblyResolve(Object sender, ResolveEventArgs args )
 {


		string mstrAssemblyPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
		string strAssembly;
		char[] delimiter = ",".ToCharArray();
		strAssembly= (args.Name.Split (delimiter))[0];
		string strAssemblyPath;

		strAssemblyPath  = Path.Combine(mstrAssemblyPath, new StringBuilder(strAssembly).Append(".dll").ToString()) ;

		if (File.Exists(strAssemblyPath))
		{
			return Assembly.LoadFrom(strAssemblyPath);
		}

		// Returning null leaves the load failure to the runtime.
		return null;

 }

}
