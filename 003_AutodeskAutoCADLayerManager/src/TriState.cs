/*
 * Compares two cell values: null and DBNull each equal only themselves, two strings compare
 * case-sensitively, two non-strings compare through IComparable, and a string never equals a
 * non-string.
 */
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.LayerManager
{
  internal sealed class TriState
  {
    public static bool Equals(object a, object b)
    {
      if (a == null && b == null)
        return true;
      if (a == null || b == null)
        return false;
      if (a == System.DBNull.Value && b == System.DBNull.Value)
        return true;
      if (a == System.DBNull.Value || b == System.DBNull.Value)
        return false;

      string astr = a as string;
      string bstr = b as string;
      if (astr == null && bstr == null)
        return ((IComparable)a).CompareTo(b) == 0;

      if (astr != null && bstr != null)
        return 0 == String.Compare(astr, bstr, false);

      return false;

    }
  }
}
