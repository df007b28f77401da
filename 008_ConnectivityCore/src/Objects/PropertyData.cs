/*
 * Identifies a property by definition id, data type and value columns, with an equality test that
 * ignores the order of the columns.
 */
using System;
using System.Collections.Generic;


namespace Connectivity.Core.Objects
{
	public class PropertyData
	{
		public string DefinitionId;
		public string DataType;
		public string[] Columns;

		public PropertyData(string id, string datatype, string valueColumn)
		{
			this.DefinitionId = id;
			this.DataType = datatype;
			this.Columns = new string[1]{valueColumn};
		}

		public PropertyData(string[] columns)
		{
			this.Columns = columns;
		}

		public override bool Equals(object obj)
		{
			PropertyData pd = obj as PropertyData;

			if(pd == null)
			{
				return false;
			}

			if(pd.DefinitionId != this.DefinitionId || pd.DataType != this.DataType || pd.Columns.Length != this.Columns.Length)
			{
				return false;
			}

			// For example, {"A","B"} matches {"B","A"}: the lengths agree and each of pd's columns
			// is found in this list.
			List<string> collection = new List<string>(this.Columns);

			foreach (string s in pd.Columns)
			{
				if (!collection.Contains(s))
				{
					return false;
				}
			}
			return true;
		}

		public override int GetHashCode()
		{
			// Uses only DefinitionId, so objects that compare equal always share a hash code.
			return DefinitionId == null ? 0 : DefinitionId.GetHashCode();
		}
	}
}
