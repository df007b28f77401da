// Stands in for the CAD host's layer filters (Autodesk.AutoCAD.LayerManager): property filters, group filters and their tree.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.LayerManager
{
	// The images a filter shows in a tree; with no native image list the indexes are the caller's own.
	public class LayerFilterDisplayImages
	{
		internal LayerFilterDisplayImages(int imageIndex, int selectedImageIndex) { ImageIndex = imageIndex; SelectedImageIndex = selectedImageIndex; }
		public IntPtr ImageListHandle { get { return IntPtr.Zero; } }
		public int ImageIndex { get; }
		public int SelectedImageIndex { get; }
	}

	// A property filter: FilterExpression holds terms VAR=="value" joined by AND, alternatives joined by OR.
	public class LayerFilter : IDisposable
	{
		public enum DialogResult
		{
			Commit,
			Cancel,
			Error,
		}

		internal LayerFilter parent;
		readonly LayerFilterCollection nested;
		internal string name = "";
		internal string expression;
		internal AndExpression[] tree;

		public LayerFilter() { nested = new LayerFilterCollection(this); }

		public string Name
		{
			get { return name; }
			set
			{
				if (value == null || value.Trim().Length == 0) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput");
				name = value;
			}
		}

		// Null or empty means no expression: every layer passes. A malformed expression is refused.
		public string FilterExpression
		{
			get { return expression; }
			set
			{
				if (string.IsNullOrEmpty(value)) { expression = null; tree = null; return; }
				tree = AndExpression.ParseOr(value);
				expression = value;
			}
		}

		public LayerFilter Parent { get { return parent; } }
		public LayerFilterCollection NestedFilters { get { return nested; } }

		public virtual bool Filter(LayerTableRecord layer)
		{
			if (tree == null) return true;
			foreach (AndExpression and in tree)
				if (and.Matches(layer)) return true;
			return false;
		}

		public AndExpression[] GetFilterExpressionTree() { return tree == null ? null : (AndExpression[])tree.Clone(); }

		// Filters the host makes itself ("All", "All Used Layers") can't be deleted or renamed.
		public bool DynamicallyGenerated { get; internal set; }
		public bool AllowDelete { get { return !DynamicallyGenerated; } }
		public bool AllowRename { get { return !DynamicallyGenerated; } }
		public virtual bool AllowNested { get { return parent == null || !DynamicallyGenerated; } }
		public virtual bool IsIdFilter { get { return false; } }
		public bool IsProxy { get { return false; } }

		public virtual LayerFilterDisplayImages DisplayImages
		{
			get { return parent == null ? new LayerFilterDisplayImages(27, 28) : new LayerFilterDisplayImages(29, 30); }
		}

		// Property and group filters have no editor of their own: the caller shows its own.
		public DialogResult ShowEditor() { return DialogResult.Error; }

		public void Dispose() { }

		internal virtual LayerFilter CopyShallow()
		{
			LayerFilter f = new LayerFilter();
			f.name = name; f.expression = expression; f.tree = tree; f.DynamicallyGenerated = DynamicallyGenerated;
			return f;
		}

		// A copy of this filter and everything nested in it; map receives old → new.
		internal LayerFilter Copy(Dictionary<LayerFilter, LayerFilter> map)
		{
			LayerFilter f = CopyShallow();
			map[this] = f;
			foreach (LayerFilter child in nested) f.nested.Add(child.Copy(map));
			return f;
		}
	}

	// A group filter: the layers it holds are listed by id.
	public class LayerGroup : LayerFilter
	{
		ObjectIdCollection layerIds = new ObjectIdCollection();

		public LayerGroup() { }

		public ObjectIdCollection LayerIds { get { return layerIds; } }
		public override bool IsIdFilter { get { return true; } }
		public override bool Filter(LayerTableRecord layer) { return layerIds.Contains(layer.ObjectId); }
		public override LayerFilterDisplayImages DisplayImages { get { return new LayerFilterDisplayImages(31, 32); } }

		internal override LayerFilter CopyShallow()
		{
			LayerGroup g = new LayerGroup();
			g.name = name; g.DynamicallyGenerated = DynamicallyGenerated;
			g.layerIds = layerIds.Copy();
			return g;
		}
	}

	// The filters nested in one filter; a filter is in at most one collection.
	public class LayerFilterCollection : IEnumerable
	{
		readonly LayerFilter owner;
		readonly List<LayerFilter> items = new List<LayerFilter>();

		internal LayerFilterCollection(LayerFilter owner) { this.owner = owner; }

		public int Count { get { return items.Count; } }
		public LayerFilter this[int index] { get { return items[index]; } }

		public void Add(LayerFilter filter)
		{
			if (filter.parent != null) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eAlreadyHasParent");
			if (!owner.AllowNested) throw new Runtime.Exception(ErrorStatus.InvalidInput, "eNotAllowed");
			filter.parent = owner;
			items.Add(filter);
		}

		public void Remove(LayerFilter filter)
		{
			if (items.Remove(filter)) filter.parent = null;
		}

		// Enumerates a copy, so a caller may move filters out while it walks them.
		public IEnumerator GetEnumerator() { return new List<LayerFilter>(items).GetEnumerator(); }
	}

	// A drawing's filters: the root ("All") and the filter last made current.
	public class LayerFilterTree
	{
		public LayerFilterTree(LayerFilter root, LayerFilter current) { Root = root; Current = current; }

		public LayerFilter Root { get; }
		public LayerFilter Current { get; }

		// What a new drawing holds: "All" with "All Used Layers" in it.
		internal static LayerFilterTree CreateDefault()
		{
			LayerFilter all = new LayerFilter { Name = "All" };
			LayerFilter used = new LayerFilter { Name = "All Used Layers", FilterExpression = "USED==\"True\"" };
			all.NestedFilters.Add(used);
			all.DynamicallyGenerated = true;
			used.DynamicallyGenerated = true;
			return new LayerFilterTree(all, all);
		}

		internal LayerFilterTree Copy()
		{
			Dictionary<LayerFilter, LayerFilter> map = new Dictionary<LayerFilter, LayerFilter>();
			LayerFilter root = Root == null ? null : Root.Copy(map);
			LayerFilter current;
			if (Current == null || !map.TryGetValue(Current, out current)) current = root;
			return new LayerFilterTree(root, current);
		}
	}

	// One OR-branch of a filter expression: its terms all hold.
	public class AndExpression
	{
		readonly RelationalExpression[] terms;

		AndExpression(RelationalExpression[] terms) { this.terms = terms; }

		public RelationalExpression[] GetRelationalExpressions() { return (RelationalExpression[])terms.Clone(); }

		internal bool Matches(LayerTableRecord layer)
		{
			foreach (RelationalExpression t in terms)
				if (!t.Matches(layer)) return false;
			return true;
		}

		// expr := and (OR and)*; and := term (AND term)*; term := VARIABLE == "constant"
		internal static AndExpression[] ParseOr(string text)
		{
			List<AndExpression> ors = new List<AndExpression>();
			List<RelationalExpression> ands = new List<RelationalExpression>();
			int i = 0;
			while (true)
			{
				ands.Add(RelationalExpression.Parse(text, ref i));
				string word = NextWord(text, ref i);
				if (word == null) break;
				if (string.Equals(word, "OR", StringComparison.OrdinalIgnoreCase)) { ors.Add(new AndExpression(ands.ToArray())); ands.Clear(); }
				else if (!string.Equals(word, "AND", StringComparison.OrdinalIgnoreCase)) throw Bad();
			}
			ors.Add(new AndExpression(ands.ToArray()));
			return ors.ToArray();
		}

		internal static string NextWord(string text, ref int i)
		{
			while (i < text.Length && char.IsWhiteSpace(text[i])) i++;
			if (i == text.Length) return null;
			int start = i;
			while (i < text.Length && (char.IsLetter(text[i]))) i++;
			if (i == start) throw Bad();
			return text.Substring(start, i - start);
		}

		internal static Runtime.Exception Bad() { return new Runtime.Exception(ErrorStatus.InvalidInput, "eInvalidInput"); }
	}

	// One term VARIABLE=="constant"; constants may hold wildcards.
	public class RelationalExpression
	{
		static readonly string[] variables = { "NAME", "USED", "OFF", "FROZEN", "LOCKED", "COLOR", "LINETYPE", "LINEWEIGHT",
			"PLOTSTYLENAME", "PLOTTABLE", "VPFROZEN", "NEWVPFROZEN" };

		RelationalExpression(string variable, string constant) { Variable = variable; Constant = constant; }

		public string Variable { get; }
		public string Constant { get; }

		internal static RelationalExpression Parse(string text, ref int i)
		{
			string variable = AndExpression.NextWord(text, ref i);
			if (variable == null || Array.IndexOf(variables, variable.ToUpperInvariant()) < 0) throw AndExpression.Bad();
			while (i < text.Length && char.IsWhiteSpace(text[i])) i++;
			if (i + 2 > text.Length || text.Substring(i, 2) != "==") throw AndExpression.Bad();
			i += 2;
			while (i < text.Length && char.IsWhiteSpace(text[i])) i++;
			if (i == text.Length || text[i] != '"') throw AndExpression.Bad();
			int end = text.IndexOf('"', i + 1);
			if (end < 0) throw AndExpression.Bad();
			RelationalExpression r = new RelationalExpression(variable.ToUpperInvariant(), text.Substring(i + 1, end - i - 1));
			i = end + 1;
			return r;
		}

		internal bool Matches(LayerTableRecord layer)
		{
			switch (Variable)
			{
				case "NAME": return Text(layer.Name);
				case "USED": return Flag(layer.IsUsed);
				case "OFF": return Flag(layer.IsOff);
				case "FROZEN": return Flag(layer.IsFrozen);
				case "LOCKED": return Flag(layer.IsLocked);
				case "PLOTTABLE": return Flag(layer.IsPlottable);
				case "NEWVPFROZEN": return Flag(layer.ViewportVisibilityDefault);
				case "VPFROZEN": return Flag(FrozenInCurrentViewport(layer));
				case "PLOTSTYLENAME": return Text(layer.PlotStyleName);
				case "COLOR": return Text(System.ComponentModel.TypeDescriptor.GetConverter(typeof(Colors.Color)).ConvertToInvariantString(layer.Color));
				case "LINEWEIGHT": return Text(layer.LineWeight.ToString());
				case "LINETYPE":
					SymbolTableRecord lt = layer.LinetypeObjectId.Target as SymbolTableRecord;
					return Text(lt == null ? "" : lt.Name);
			}
			return false;
		}

		bool Flag(bool value) { return string.Equals(Constant.Trim(), value.ToString(), StringComparison.OrdinalIgnoreCase); }
		bool Text(string value) { return Internal.Utils.WcMatch(value ?? "", Constant); }

		static bool FrozenInCurrentViewport(LayerTableRecord layer)
		{
			ApplicationServices.Document doc = ApplicationServices.Application.DocumentManager.MdiActiveDocument;
			Viewport vp = doc == null ? null : doc.Editor.CurrentViewportObjectId.Target as Viewport;
			return vp != null && vp.frozenLayers.Contains(layer.ObjectId);
		}
	}
}
