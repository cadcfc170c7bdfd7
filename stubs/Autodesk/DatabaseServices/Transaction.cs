// Stand-in for Autodesk.AutoCAD.DatabaseServices.Transaction: opens objects and keeps their changes only when
// committed. An object opened for write has its state recorded first; a transaction disposed without Commit puts
// every recorded object back and drops the objects added in it. A nested transaction's records pass to the
// enclosing one when it commits.
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using AutodeskHost;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Transaction : IDisposable
    {
        private readonly TransactionManager manager;
        private readonly Dictionary<DBObject, ObjectState> recorded = new Dictionary<DBObject, ObjectState>();
        private readonly List<DBObject> added = new List<DBObject>();
        private bool ended;

        internal Transaction(TransactionManager manager) { this.manager = manager; }

        public TransactionManager TransactionManager => manager;

        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false);

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode, openErased, false);

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (ended) throw new Runtime.Exception(ErrorStatus.NoActiveTransactions);
            var obj = id.Target;
            if (obj == null) throw new Runtime.Exception(ErrorStatus.NullObjectId);
            if (obj.Database != manager.Database) throw new Runtime.Exception(ErrorStatus.WrongDatabase);
            if (obj.IsErased && !openErased) throw new Runtime.Exception(ErrorStatus.WasErased);
            if (mode == OpenMode.ForWrite) { Record(obj); manager.Database.RaiseObjectOpenedForModify(obj); }
            return obj;
        }

        /// <summary>Object already in the database (appended to its owner); the stand-in only notes it as new here.</summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            if (add && obj.Database == manager.Database && !added.Contains(obj)) added.Add(obj);
        }

        public void Commit()
        {
            if (ended) throw new Runtime.Exception(ErrorStatus.NoActiveTransactions);
            ended = true;
            manager.Pop(this);
            var outer = manager.TopTransaction;
            if (outer != null)
            {
                foreach (var kv in recorded)
                    if (!outer.recorded.ContainsKey(kv.Key)) outer.recorded.Add(kv.Key, kv.Value);
                foreach (var o in added)
                    if (!outer.added.Contains(o)) outer.added.Add(o);
            }
            else
            {
                foreach (var o in new List<DBObject>(recorded.Keys)) if (!o.IsErased) manager.Database.RaiseObjectModified(o);
            }
        }

        public void Abort()
        {
            if (ended) return;
            ended = true;
            manager.Pop(this);
            ObjectState.Restoring = true;
            try
            {
                foreach (var state in recorded.Values) state.Restore();
                for (int i = added.Count - 1; i >= 0; i--) manager.Database.RemoveObject(added[i]);
            }
            finally { ObjectState.Restoring = false; }
        }

        public void Dispose() => Abort();

        internal void Record(DBObject obj)
        {
            if (ObjectState.Restoring || ended || added.Contains(obj) || recorded.ContainsKey(obj)) return;
            recorded.Add(obj, ObjectState.Capture(obj));
        }

        internal void NoteAdded(DBObject obj)
        {
            if (!added.Contains(obj)) added.Add(obj);
        }
    }
}
