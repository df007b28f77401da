// Stands in for the CAD host's DBDictionary (named-object and extension dictionaries: keys to objects).
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public partial class DBDictionary : DBObject, IEnumerable
	{
		internal List<KeyValuePair<string, long>> entries = new List<KeyValuePair<string, long>>();

		public DBDictionary() { }

		public int Count { get { return Live().Count; } }

		public bool Contains(string key) { return IndexOf(key) >= 0; }
		public bool Contains(ObjectId id) { return IndexOf(id) >= 0; }

		public ObjectId GetAt(string key)
		{
			int i = IndexOf(key);
			if (i < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound");
			return new ObjectId(database, entries[i].Value);
		}

		// Adds the object to the database when it is not in it yet; an existing key is replaced.
		public ObjectId SetAt(string key, DBObject value)
		{
			// Nothing here checks that the dictionary is open for write, in SetAt, Remove or
			// SetName; the host throws eNotOpenForWrite when a dictionary opened for read is
			// changed.
			if (string.IsNullOrEmpty(key) || key.IndexOfAny(SymbolTableRecord.InvalidNameChars.ToCharArray()) >= 0)
				throw new Runtime.Exception(ErrorStatus.InvalidKey, "eInvalidKey");
			if (database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId, "eNoDatabase");
			if (value.database == null) database.AddObject(value, ObjectId);
			else value.ownerId = ObjectId;
			modified = true;
			int i = IndexOf(key);
			KeyValuePair<string, long> entry = new KeyValuePair<string, long>(key, value.handle);
			if (i >= 0) entries[i] = entry; else entries.Add(entry);
			return value.ObjectId;
		}

		public ObjectId Remove(string key)
		{
			int i = IndexOf(key);
			if (i < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound");
			ObjectId id = new ObjectId(database, entries[i].Value);
			entries.RemoveAt(i);
			modified = true;
			return id;
		}

		public void Remove(ObjectId id)
		{
			int i = IndexOf(id);
			if (i < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound");
			entries.RemoveAt(i);
			modified = true;
		}

		public void SetName(string oldKey, string newKey)
		{
			int i = IndexOf(oldKey);
			if (i < 0) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eKeyNotFound");
			if (string.IsNullOrEmpty(newKey) || newKey.IndexOfAny(SymbolTableRecord.InvalidNameChars.ToCharArray()) >= 0)
				throw new Runtime.Exception(ErrorStatus.InvalidKey, "eInvalidKey");
			int j = IndexOf(newKey);
			if (j >= 0 && j != i) throw new Runtime.Exception(ErrorStatus.DuplicateKey, "eDuplicateKey");
			entries[i] = new KeyValuePair<string, long>(newKey, entries[i].Value);
			modified = true;
		}

		public IEnumerator GetEnumerator()
		{
			List<DBDictionaryEntry> list = new List<DBDictionaryEntry>();
			foreach (KeyValuePair<string, long> e in Live()) list.Add(new DBDictionaryEntry(e.Key, new ObjectId(database, e.Value)));
			return list.GetEnumerator();
		}

		protected internal override void CopyOwnedCollections() { entries = new List<KeyValuePair<string, long>>(entries); }

		// Entries whose object was erased are skipped, as the host's dictionary does.
		List<KeyValuePair<string, long>> Live()
		{
			List<KeyValuePair<string, long>> list = new List<KeyValuePair<string, long>>();
			foreach (KeyValuePair<string, long> e in entries)
			{
				DBObject o = database == null ? null : database.Find(e.Value);
				if (o != null && !o.IsErased) list.Add(e);
			}
			return list;
		}

		int IndexOf(string key)
		{
			for (int i = 0; i < entries.Count; i++)
				if (string.Equals(entries[i].Key, key, StringComparison.OrdinalIgnoreCase) && IsLive(entries[i].Value)) return i;
			return -1;
		}

		int IndexOf(ObjectId id)
		{
			for (int i = 0; i < entries.Count; i++)
				if (entries[i].Value == id.Handle && id.Database == database && IsLive(entries[i].Value)) return i;
			return -1;
		}

		bool IsLive(long handle)
		{
			DBObject o = database == null ? null : database.Find(handle);
			return o != null && !o.IsErased;
		}
	}

	public partial struct DBDictionaryEntry
	{
		public DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
		public string Key { get; }
		public ObjectId Value { get; }
		public static explicit operator DictionaryEntry(DBDictionaryEntry entry) { return new DictionaryEntry(entry.Key, entry.Value); }
	}
}
