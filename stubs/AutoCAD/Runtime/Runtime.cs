// Stands in for the CAD host's Autodesk.AutoCAD.Runtime namespace (plug-in loading attributes, wrappers, errors).
using System;
using System.Globalization;
using System.Reflection;

namespace Autodesk.AutoCAD.Runtime
{
	public partial interface IExtensionApplication
	{
		void Initialize();
		void Terminate();
	}

	[AttributeUsage(AttributeTargets.Assembly)]
	public partial class ExtensionApplicationAttribute : Attribute
	{
		public ExtensionApplicationAttribute(Type type) { Type = type; }
		public Type Type { get; }
	}

	[Flags]
	public enum CommandFlags
	{
		Modal = 0,
		Transparent = 1,
		UsePickSet = 2,
	}

	[AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
	public partial class CommandMethodAttribute : Attribute
	{
		public CommandMethodAttribute(string globalName) : this(null, globalName, globalName, CommandFlags.Modal, null) { }
		public CommandMethodAttribute(string group, string globalName, string localName, CommandFlags flags) : this(group, globalName, localName, flags, null) { }
		public CommandMethodAttribute(string group, string globalName, string localName, CommandFlags flags, string helpTopic)
		{
			GroupName = group; GlobalName = globalName; LocalizedNameId = localName; Flags = flags; HelpTopic = helpTopic;
		}
		public string GroupName { get; }
		public string GlobalName { get; }
		public string LocalizedNameId { get; }
		public CommandFlags Flags { get; }
		public string HelpTopic { get; }
	}

	[AttributeUsage(AttributeTargets.Method | AttributeTargets.Class, AllowMultiple = true)]
	public partial class FileExistsConditionAttribute : Attribute
	{
		public FileExistsConditionAttribute(string file) { File = file; }
		public string File { get; }
	}

	public partial class DisposableWrapper : IDisposable
	{
		public bool IsDisposed { get; private set; }
		public void Dispose()
		{
			if (IsDisposed) return;
			IsDisposed = true;
			Dispose(true);
		}
		protected virtual void Dispose(bool disposing) { }
	}

	public partial class RXClass
	{
		internal RXClass(string dxfName) { DxfName = dxfName; }
		public string DxfName { get; }
	}

	public partial class RXObject : DisposableWrapper
	{
		// The DXF name of a class is its type name upper-cased (DwfReference -> DWFREFERENCE).
		public static RXClass GetClass(Type type) { return new RXClass(type.Name.ToUpperInvariant()); }
	}

	public static partial class SystemObjects
	{
		public static DynamicLinker DynamicLinker { get; } = new DynamicLinker();
	}

	public partial class DynamicLinker
	{
		/// <summary>
		/// Always 1033 in this stub, whatever the language; the host gives the locale of the
		/// product that is running.
		/// </summary>
		public int ProductLcid { get { return 1033; } }
	}

	public enum ErrorStatus
	{
		Ok = 0,
		NotImplementedYet = 3,
		InvalidInput = 5,
		KeyNotFound = 54,
		DuplicateKey = 59,
		InvalidKey = 60,
		NullObjectId = 62,
		WasErased = 84,
		InvalidSymTableNameLength = 87,
		DuplicateRecordName = 103,
		FileAccessErr = 77,
		FileNotFound = 80,
		BadFileHandle = 300,
		InvalidDwgVersion = 163,
		EmptyBlockName = 140,
		NoActiveTransactions = 149,
		NotInDocumentContext = 335,
		UserBreak = 5002,
	}

	public partial class Exception : System.Exception
	{
		public Exception(ErrorStatus errorStatus) : base("e" + errorStatus) { ErrorStatus = errorStatus; }
		public Exception(ErrorStatus errorStatus, string message) : base(message) { ErrorStatus = errorStatus; }
		public ErrorStatus ErrorStatus { get; }
	}

	public static partial class Interop
	{
		public static void ThrowExceptionForErrorStatus(int errorStatus)
		{
			if (errorStatus != 0) throw new Exception((ErrorStatus)errorStatus);
		}
	}

	public static partial class ExtensionLoader
	{
		/// <summary>
		/// Only loads the assembly; the host also runs the assembly's extension application
		/// Initialize and registers its commands.
		/// </summary>
		public static Assembly Load(string path) { return Assembly.LoadFrom(path); }
	}

	// Distances and angles as invariant decimal text; angles in degrees on screen, radians in code.
	public static partial class Converter
	{
		/// <summary>
		/// Always four decimals, so 2.5 gives "2.5000"; the host formats by the drawing's length
		/// units and precision.
		/// </summary>
		public static string DistanceToString(double value) { return value.ToString("0.0000", CultureInfo.InvariantCulture); }
		public static string AngleToString(double value) { return (value * 180.0 / Math.PI).ToString("0.####", CultureInfo.InvariantCulture); }
		public static double StringToDistance(string text) { return Parse(text); }
		public static double StringToAngle(string text) { return Parse(text) * Math.PI / 180.0; }

		// Text that is no number fails as the host's parser does, with eInvalidInput.
		static double Parse(string text)
		{
			double value;
			if (text == null || !double.TryParse(text.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, out value))
				throw new Exception(ErrorStatus.InvalidInput);
			return value;
		}
	}

	public static partial class UnmanagedResource
	{
		public static IntPtr AcadResourceHandle { get { return IntPtr.Zero; } }
		// The host's own string table is not here: the id is given back as text.
		public static string LoadString(IntPtr module, int id) { return "#" + id.ToString(CultureInfo.InvariantCulture); }
	}

	public static partial class RuntimeSystem
	{
		/// <summary>
		/// The lcid is ignored and only the services are made current; the host's call also
		/// initializes its database runtime.
		/// </summary>
		public static void Initialize(DatabaseServices.HostApplicationServices services, int lcid) { DatabaseServices.HostApplicationServices.Current = services; }
		public static void Terminate() { }
	}
}
