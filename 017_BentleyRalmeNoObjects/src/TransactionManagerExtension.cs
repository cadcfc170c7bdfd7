/*
 * Static entry points for closing, grouping and rolling back transactions. Each one forwards to a
 * protected abstract method on the TransactionManagerExtension held by the current repository
 * connection manager.
 */
using Bentley.EC.Persistence;
using Bentley.RalmeNo.Objects.DataAccess;

namespace Bentley.RalmeNo.Objects
{
		public abstract class TransactionManagerExtension
		{
				protected abstract void _CloseCurrentTransaction();
				protected abstract void _StartTransactionGroup();
				protected abstract void _EndTransactionGroup();
				protected abstract void _RollbackCurrentTransaction();

				public static void CloseCurrentTransaction()
				{
						Instance._CloseCurrentTransaction();
				}
				public static void StartTransactionGroup()
				{
						Instance._StartTransactionGroup();
				}
				public static void EndTransactionGroup()
				{
						Instance._EndTransactionGroup();
				}
				public static void RollbackCurrentTransaction()
				{
						Instance._RollbackCurrentTransaction();
				}

				/// <summary>
				/// Looked up again on every call rather than cached, so each call goes to whichever
				/// manager GetManager returns at that moment.
				/// </summary>
				private static TransactionManagerExtension Instance
				{
						get { return RepositoryConnectionManager.Instance.GetManager().TransactionManager; }
				}
		}
}
