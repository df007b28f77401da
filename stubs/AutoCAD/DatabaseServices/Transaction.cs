// Stands in for the CAD host's Transaction and TransactionManager (nested transactions; abort restores what was opened).
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
	public partial class Transaction : DisposableWrapper
	{
		readonly TransactionManager manager;
		// Objects opened in this transaction and their state when first opened.
		internal readonly Dictionary<DBObject, DBObject> snapshots = new Dictionary<DBObject, DBObject>();
		internal readonly List<DBObject> created = new List<DBObject>();
		bool ended;
		// A transaction handed out by TopTransaction only refers to the open one: disposing it
		// ends nothing.
		readonly Transaction real;

		internal Transaction(TransactionManager manager) { this.manager = manager; real = this; }
		internal Transaction(Transaction open) { manager = open.manager; real = open; }

		public DBObject GetObject(ObjectId id, OpenMode mode) { return GetObject(id, mode, false, false); }
		public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) { return GetObject(id, mode, openErased, false); }
		/// <summary>
		/// Neither the layer lock nor forceOpenOnLockedLayer is checked here; the host refuses to
		/// open an entity on a locked layer for write unless that flag is set.
		/// </summary>
		public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
		{
			if (real != this) return real.GetObject(id, mode, openErased, forceOpenOnLockedLayer);
			if (ended) throw new Runtime.Exception(ErrorStatus.NoActiveTransactions);
			if (id.IsNull) throw new Runtime.Exception(ErrorStatus.NullObjectId, "eNullObjectId");
			DBObject obj = id.Target;
			if (obj == null) throw new Runtime.Exception(ErrorStatus.KeyNotFound, "eUnknownHandle");
			if (obj.IsErased && !openErased) throw new Runtime.Exception(ErrorStatus.WasErased, "eWasErased");
			Track(obj);
			if (mode == OpenMode.ForWrite) { obj.writeEnabled = true; obj.modified = true; }
			return obj;
		}

		public void AddNewlyCreatedDBObject(DBObject obj, bool add)
		{
			if (real != this) { real.AddNewlyCreatedDBObject(obj, add); return; }
			if (obj.database == null) throw new Runtime.Exception(ErrorStatus.NullObjectId, "eNoDatabase");
			if (!add) return;
			if (!created.Contains(obj)) created.Add(obj);
		}

		public void Commit()
		{
			if (real != this) { real.Commit(); return; }
			if (ended) throw new Runtime.Exception(ErrorStatus.NoActiveTransactions);
			ended = true;
			manager.End(this, true);
		}

		public void Abort()
		{
			if (real != this) { real.Abort(); return; }
			if (ended) return;
			ended = true;
			manager.End(this, false);
		}

		protected override void Dispose(bool disposing) { if (real == this) Abort(); }

		internal void Track(DBObject obj)
		{
			if (!snapshots.ContainsKey(obj) && !created.Contains(obj)) snapshots.Add(obj, obj.Snapshot());
		}

		internal void Undo()
		{
			foreach (KeyValuePair<DBObject, DBObject> s in snapshots) s.Key.Restore(s.Value);
			for (int i = created.Count - 1; i >= 0; i--)
				if (created[i].database != null) created[i].database.RemoveObject(created[i]);
		}
	}

	public partial class TransactionManager : DisposableWrapper
	{
		readonly Database database;
		readonly List<Transaction> open = new List<Transaction>();

		internal TransactionManager(Database database) { this.database = database; }

		public Transaction StartTransaction()
		{
			Transaction t = new Transaction(this);
			open.Add(t);
			return t;
		}

		public Transaction TopTransaction { get { return open.Count == 0 ? null : new Transaction(open[open.Count - 1]); } }
		public int NumberOfActiveTransactions { get { return open.Count; } }

		public DBObject GetObject(ObjectId id, OpenMode mode) { return Top.GetObject(id, mode, false, false); }
		public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) { return Top.GetObject(id, mode, openErased, false); }
		public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer) { return Top.GetObject(id, mode, openErased, forceOpenOnLockedLayer); }
		public void AddNewlyCreatedDBObject(DBObject obj, bool add) { Top.AddNewlyCreatedDBObject(obj, add); }

		/// <summary>
		/// Both methods do nothing here because nothing is drawn, while the host's FlushGraphics
		/// brings the display up to date for the objects changed so far.
		/// </summary>
		public void EnableGraphicsFlush(bool enable) { }
		public void FlushGraphics() { }

		// Disposing the manager ends nothing: the database stays usable.
		protected override void Dispose(bool disposing) { }

		Transaction Top
		{
			get
			{
				if (open.Count == 0) throw new Runtime.Exception(ErrorStatus.NoActiveTransactions, "eNoActiveTransactions");
				return open[open.Count - 1];
			}
		}

		internal void ObjectAdded(DBObject obj)
		{
			if (open.Count > 0) open[open.Count - 1].created.Add(obj);
		}

		// Ending a transaction ends those started inside it first; a committed inner transaction
		// hands what it opened to the one around it, so an outer abort undoes it too.
		internal void End(Transaction t, bool commit)
		{
			int index = open.IndexOf(t);
			if (index < 0) return;
			while (open.Count - 1 > index) open[open.Count - 1].Abort();
			open.RemoveAt(index);
			if (!commit) { t.Undo(); }
			Transaction outer = open.Count == 0 ? null : open[open.Count - 1];
			if (commit && outer != null)
			{
				foreach (KeyValuePair<DBObject, DBObject> s in t.snapshots)
					if (!outer.snapshots.ContainsKey(s.Key) && !outer.created.Contains(s.Key)) outer.snapshots.Add(s.Key, s.Value);
				foreach (DBObject o in t.created) if (!outer.created.Contains(o)) outer.created.Add(o);
			}
			if (outer == null)
			{
				foreach (DBObject o in t.snapshots.Keys) o.writeEnabled = false;
				foreach (DBObject o in t.created) o.writeEnabled = false;
			}
		}
	}
}
