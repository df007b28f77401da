// Stands in for the CAD host's Color comparison (part 003 compares cell values through IComparable).
using System;

namespace Autodesk.AutoCAD.Colors
{
	public sealed partial class Color : IComparable
	{
		// Equal colours compare as 0; others by method, index, then value.
		public int CompareTo(object obj)
		{
			Color c = obj as Color;
			if (c == null) return 1;
			if (Equals(c)) return 0;
			int r = ColorMethod.CompareTo(c.ColorMethod);
			if (r == 0) r = ColorIndex.CompareTo(c.ColorIndex);
			if (r == 0) r = ColorValue.ToArgb().CompareTo(c.ColorValue.ToArgb());
			return r;
		}
	}
}
