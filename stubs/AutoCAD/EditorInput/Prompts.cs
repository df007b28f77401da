// Stands in for the CAD host's prompt options and results (keywords, selection, entity, string, integer, file name).
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
	public enum PromptStatus
	{
		None = 5000,
		Modeless = 5027,
		Other = 5028,
		OK = 5100,
		Keyword = -5005,
		Cancel = -5002,
		Error = -5001,
	}

	public partial class Keyword
	{
		internal Keyword(string globalName, string localName) { GlobalName = globalName; LocalName = localName; DisplayName = localName; }
		public string GlobalName { get; }
		public string LocalName { get; }
		public string DisplayName { get; set; }
		public bool Visible { get; set; } = true;
		public bool Enabled { get; set; } = true;
	}

	public partial class KeywordCollection : IEnumerable
	{
		readonly List<Keyword> keywords = new List<Keyword>();

		public string Default { get; set; }
		public int Count { get { return keywords.Count; } }
		public Keyword this[int index] { get { return keywords[index]; } }

		public void Add(string globalName) { Add(globalName, globalName); }
		public void Add(string globalName, string localName) { keywords.Add(new Keyword(globalName, localName)); }
		public void Clear() { keywords.Clear(); }
		public IEnumerator GetEnumerator() { return keywords.GetEnumerator(); }

		// Global names separated by spaces.
		internal void AddGlobals(string globalKeywords)
		{
			if (globalKeywords == null) return;
			foreach (string k in globalKeywords.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) Add(k);
		}

		// The keyword an answer names: whole name first, else the one name it begins uniquely.
		internal Keyword Match(string answer)
		{
			string a = answer.Trim();
			if (a.Length == 0) return null;
			foreach (Keyword k in keywords)
				if (k.Enabled && (string.Equals(k.LocalName, a, StringComparison.OrdinalIgnoreCase) || string.Equals(k.GlobalName, a, StringComparison.OrdinalIgnoreCase)))
					return k;
			Keyword found = null;
			foreach (Keyword k in keywords)
			{
				// A prefix of the local name picks a keyword only when it fits exactly one enabled
				// keyword, and two fits give null. AutoCAD instead takes the capital letters in
				// the local name as its shortcut, as in "X" for "eXit".
				if (!k.Enabled || !k.LocalName.StartsWith(a, StringComparison.OrdinalIgnoreCase)) continue;
				if (found != null) return null;
				found = k;
			}
			return found;
		}

		internal string Display()
		{
			List<string> shown = new List<string>();
			foreach (Keyword k in keywords) if (k.Visible && k.Enabled) shown.Add(k.DisplayName);
			return shown.Count == 0 ? "" : " [" + string.Join("/", shown.ToArray()) + "]";
		}
	}

	public abstract partial class PromptOptions
	{
		readonly KeywordCollection keywords = new KeywordCollection();
		protected PromptOptions(string message) { Message = message; }
		/// <summary>
		/// The global names are also used as local and display names. AutoCAD takes the local names
		/// from the bracketed list in the message instead.
		/// </summary>
		protected PromptOptions(string message, string globalKeywords) { Message = message; keywords.AddGlobals(globalKeywords); }
		public string Message { get; set; }
		public KeywordCollection Keywords { get { return keywords; } }
		public bool AppendKeywordsToMessage { get; set; } = true;

		// The message with the keyword list when the message does not show it already.
		internal string Text()
		{
			string m = Message ?? "";
			string tail = m.TrimEnd();
			if (AppendKeywordsToMessage && keywords.Count > 0 && m.IndexOf('[') < 0)
			{
				bool colon = tail.EndsWith(":");
				if (colon) tail = tail.Substring(0, tail.Length - 1);
				m = tail + keywords.Display() + (colon ? ":" : "");
			}
			return m.EndsWith(" ") ? m : m + " ";
		}
	}

	public partial class PromptSelectionOptions : PromptOptions
	{
		public PromptSelectionOptions() : base("Select objects:") { }
		public string MessageForAdding { get; set; }
		public string MessageForRemoval { get; set; }
		public bool RejectObjectsFromNonCurrentSpace { get; set; }
		public bool RejectObjectsOnLockedLayers { get; set; }
		public bool RejectPaperspaceViewport { get; set; }
		public bool SingleOnly { get; set; }
	}

	public partial class PromptEntityOptions : PromptOptions
	{
		public PromptEntityOptions(string message) : base(message) { }
		public PromptEntityOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords) { }
		public bool AllowNone { get; set; }
		public bool AllowObjectOnLockedLayer { get; set; }
	}

	public partial class PromptStringOptions : PromptOptions
	{
		public PromptStringOptions(string message) : base(message) { }
		public bool AllowSpaces { get; set; }
		public string DefaultValue { get; set; }
		public bool UseDefaultValue { get; set; }
	}

	public partial class PromptKeywordOptions : PromptOptions
	{
		public PromptKeywordOptions(string message) : base(message) { }
		public PromptKeywordOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords) { }
		public bool AllowNone { get; set; }
	}

	public partial class PromptIntegerOptions : PromptOptions
	{
		public PromptIntegerOptions(string message) : base(message) { }
		public PromptIntegerOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords) { }
		public bool AllowNone { get; set; }
		public bool AllowNegative { get; set; }
		public bool AllowZero { get; set; } = true;
		public bool UseDefaultValue { get; set; }
		public int DefaultValue { get; set; }
		public int LowerLimit { get; set; } = int.MinValue;
		public int UpperLimit { get; set; } = int.MaxValue;
	}

	public partial class PromptOpenFileOptions : PromptOptions
	{
		public PromptOpenFileOptions(string message) : base(message) { }
		public string DialogCaption { get; set; }
		public string DialogName { get; set; }
		public string Filter { get; set; }
		public bool PreferCommandLine { get; set; }
		public string InitialFileName { get; set; }
		public string InitialDirectory { get; set; }
	}

	public partial class PromptPointOptions : PromptOptions
	{
		public PromptPointOptions(string message) : base(message) { }
		public PromptPointOptions(string messageAndKeywords, string globalKeywords) : base(messageAndKeywords, globalKeywords) { }
		public bool AllowNone { get; set; }
	}

	public partial class PromptResult
	{
		internal PromptResult(PromptStatus status, string stringResult) { Status = status; StringResult = stringResult; }
		public PromptStatus Status { get; }
		public string StringResult { get; }
		public override string ToString() { return Status + (StringResult == null ? "" : " " + StringResult); }
	}

	public partial class PromptEntityResult : PromptResult
	{
		internal PromptEntityResult(PromptStatus status, string stringResult, ObjectId id) : base(status, stringResult) { ObjectId = id; }
		public ObjectId ObjectId { get; }
		/// <summary>
		/// This is never set, so it stays at the origin. In AutoCAD it holds the point where the
		/// object was picked.
		/// </summary>
		public Point3d PickedPoint { get; }
	}

	public partial class PromptSelectionResult : PromptResult
	{
		internal PromptSelectionResult(PromptStatus status, SelectionSet value) : base(status, null) { Value = value; }
		public SelectionSet Value { get; }
	}

	public partial class PromptIntegerResult : PromptResult
	{
		internal PromptIntegerResult(PromptStatus status, string stringResult, int value) : base(status, stringResult) { Value = value; }
		public int Value { get; }
	}

	public partial class PromptDoubleResult : PromptResult
	{
		internal PromptDoubleResult(PromptStatus status, string stringResult, double value) : base(status, stringResult) { Value = value; }
		public double Value { get; }
	}

	public partial class PromptPointResult : PromptResult
	{
		internal PromptPointResult(PromptStatus status, string stringResult, Point3d value) : base(status, stringResult) { Value = value; }
		public Point3d Value { get; }
	}

	public partial class PromptFileNameResult : PromptResult
	{
		internal PromptFileNameResult(PromptStatus status, string stringResult) : base(status, stringResult) { }
		/// <summary>
		/// This is always false here. In AutoCAD it tells whether the file was chosen to be opened
		/// read-only.
		/// </summary>
		public bool ReadOnly { get; }
	}

	public partial class SelectionSet
	{
		readonly ObjectId[] ids;
		internal SelectionSet(ObjectId[] ids) { this.ids = ids; }
		public ObjectId[] GetObjectIds() { return (ObjectId[])ids.Clone(); }
		public int Count { get { return ids.Length; } }
	}

	public partial class SelectionFilter
	{
		public SelectionFilter(TypedValue[] value) { Values = value; }
		internal TypedValue[] Values { get; }
	}
}
