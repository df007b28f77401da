/*
 * Translates between EntityClass values and their names through two dictionaries filled in the
 * static constructor, which must list the same nine pairs in both directions.
 */
using System.Collections.Generic;

namespace Connectivity.Core.Objects
{
	public static class EntityClasses
	{
		private static Dictionary<EntityClass,string> m_entityClassids;
		private static Dictionary<string,EntityClass> m_entityClassnames;

		static EntityClasses()
		{
			m_entityClassids = new Dictionary<EntityClass, string>();
			m_entityClassnames = new Dictionary<string, EntityClass>();

			// Add throws on a duplicate key, so a repeated entry would make type initialization
			// fail and leave the class unusable.
			m_entityClassids.Add(EntityClass.FileMaster,"FileMaster");
			m_entityClassids.Add(EntityClass.FileIteration,"FileIteration");
			m_entityClassids.Add(EntityClass.ItemIteration,"ItemIteration");
			m_entityClassids.Add(EntityClass.ForumMessage,"ForumMessage");
			m_entityClassids.Add(EntityClass.ChangeOrder,"ChangeOrder");
			m_entityClassids.Add(EntityClass.ChangeOrderItemLink,"ChangeOrderItemLink");
			m_entityClassids.Add(EntityClass.ItemRefDesIteration, "ItemRefDesIteration");
			m_entityClassids.Add(EntityClass.BOMComponent, "BOMComponent");
			m_entityClassids.Add(EntityClass.ValueSet, "ValueSet");

			m_entityClassnames.Add("FileMaster",EntityClass.FileMaster);
			m_entityClassnames.Add("FileIteration",EntityClass.FileIteration);
			m_entityClassnames.Add("ItemIteration",EntityClass.ItemIteration);
			m_entityClassnames.Add("ForumMessage",EntityClass.ForumMessage);
			m_entityClassnames.Add("ChangeOrder",EntityClass.ChangeOrder);
			m_entityClassnames.Add("ChangeOrderItemLink",EntityClass.ChangeOrderItemLink);
			m_entityClassnames.Add("ItemRefDesIteration",EntityClass.ItemRefDesIteration);
			m_entityClassnames.Add("BOMComponent",EntityClass.BOMComponent);
			m_entityClassnames.Add("ValueSet",EntityClass.ValueSet);
		}

		/// <summary>
		/// A null id gives null; an id that matches none of the nine registered values throws
		/// KeyNotFoundException from the dictionary.
		/// </summary>
		public static string GetName(long? classid)
		{
			if (classid.HasValue)
			{
				return m_entityClassids[(EntityClass)classid.Value];
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Null or empty gives null. Lookup is case-sensitive, so "filemaster" throws
		/// KeyNotFoundException, while "FileMaster" returns the numeric value of
		/// EntityClass.FileMaster.
		/// </summary>
		public static long? GetId(string classname)
		{
			if (!string.IsNullOrEmpty(classname))
			{
				return (long)m_entityClassnames[classname];
			}
			else
			{
				return null;
			}
		}

	}
}
