// Stand-in for Autodesk.AutoCAD.DatabaseServices.TransactionManager: the stack of a database's open transactions.
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// StartOpenCloseTransaction pushes an ordinary Transaction, so it becomes TopTransaction and
    /// nests, while AutoCAD's open-close transaction stays off this stack. Pop removes by identity,
    /// not only from the top.
    /// </summary>
    public class TransactionManager
    {
        private readonly List<Transaction> stack = new List<Transaction>();

        internal TransactionManager(Database database) { Database = database; }

        internal Database Database { get; }

        /// <summary>Nothing to flush: the stand-in draws nothing.</summary>
        public void QueueForGraphicsFlush() { }
        public void EnableGraphicsFlush(bool doEnable) { }

        public Transaction TopTransaction => stack.Count == 0 ? null : stack[stack.Count - 1];
        public int NumberOfActiveTransactions => stack.Count;

        public Transaction StartTransaction()
        {
            var tr = new Transaction(this);
            stack.Add(tr);
            return tr;
        }

        public Transaction StartOpenCloseTransaction() => StartTransaction();
        /// <summary>The stand-in draws nothing, so there is nothing to flush.</summary>
        public void FlushGraphics() { }

        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false);

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased)
        {
            var tr = TopTransaction ?? throw new Runtime.Exception(ErrorStatus.NoActiveTransactions);
            return tr.GetObject(id, mode, openErased);
        }

        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            var tr = TopTransaction ?? throw new Runtime.Exception(ErrorStatus.NoActiveTransactions);
            return tr.GetObject(id, mode, openErased, forceOpenOnLockedLayer);
        }

        public void AddNewlyCreatedDBObject(DBObject obj, bool add)
        {
            var tr = TopTransaction ?? throw new Runtime.Exception(ErrorStatus.NoActiveTransactions);
            tr.AddNewlyCreatedDBObject(obj, add);
        }

        internal void Pop(Transaction tr) => stack.Remove(tr);
    }
}
