/*
 * Caches linetype record names by ObjectId, opening each record for read through its database's
 * transaction manager only on the first lookup; reverse lookups scan just the cached entries.
 */
using System;
using System.Collections;
using System.Collections.Specialized;

using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.LayerManager
{

	#region LinetypeCache Class

	internal class LinetypeCache
	{
		public object MapObjectIdToName(ObjectId id)
		{
			if (cache_.Contains(id))
				return cache_[id];

			string name;
			using (SymbolTableRecord ltr = 
				(SymbolTableRecord)id.Database.TransactionManager.
				GetObject(id, OpenMode.ForRead))
				name = ltr.Name;

			cache_.Add(id, name);
			return name;
		}

		public object MapNameToObjectId(string name)
		{
			foreach (DictionaryEntry de in cache_)
			{
				// The comparison is case-sensitive, so "Dashed" does not match "DASHED".
				if (string.Compare((string)de.Value, name) == 0)
					return de.Key;
			}
			// Null also results when the name exists in the database but was never cached by
			// MapObjectIdToName.
			return null;
		}

		private HybridDictionary cache_ = new HybridDictionary();
	}

	#endregion

}
