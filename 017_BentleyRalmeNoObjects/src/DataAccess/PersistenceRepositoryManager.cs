/*
 * Abstract source of connections, object sets, a DWG-mode flag and a transaction manager. Each
 * internal member forwards to a protected abstract counterpart, so subclasses supply the behaviour
 * while only this assembly calls it.
 */
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.DataAccess
{
    public abstract class PersistenceRepositoryManager
    {
        internal DataConnection GetNewConnection()
        {
            return _GetNewConnection();
        }
        protected abstract DataConnection _GetNewConnection();

        internal IObjectSet GetNewObjectSet()
        {
            return _GetNewObjectSet();
        }
        protected abstract IObjectSet _GetNewObjectSet();

        internal bool IsDWGMode => _IsDWGMode;

        protected abstract bool _IsDWGMode { get; }

        internal TransactionManagerExtension TransactionManager => _TransactionManager;

        protected abstract TransactionManagerExtension _TransactionManager { get; }
    }
}
