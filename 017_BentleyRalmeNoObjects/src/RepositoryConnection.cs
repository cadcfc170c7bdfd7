using Bentley.RalmeNo.Objects.DataAccess;
using Bentley.RalmeNo.Objects.Engine;
using Bentley.ECSystem.Repository;
using Bentley.ECSystem.Session;

namespace Bentley.RalmeNo.Objects {
		/// <summary>
		/// Base class for specialized repository connections.
		/// <para /> When you're finished working with the repository, call the Close method to terminate the connection.
		/// </summary>
		public abstract class RepositoryConnection {
				private DataConnection m_dataConnection;
				private MasterObjectSpace m_objectSpace;

				#region abstracts
				protected internal abstract bool IsActive { get; }
				#endregion

				/// <summary>
				/// The object space is created at construction, but the data connection is not; it
				/// is made on first use of DataConnection.
				/// </summary>
				protected RepositoryConnection(RuleProcessor ruleProcessor) {
						m_objectSpace = new MasterObjectSpace(this);
						if (ruleProcessor != null) {
								m_objectSpace.AddTransactionChangeHandler(ruleProcessor);
						}
				}

            private DataConnection NewDataConnection()
        {
            return RepositoryConnectionManager.Instance.GetManager().GetNewConnection();
        }

				/// <summary>
				/// Internal Data Connection used to get object tracker and other internal services
				/// </summary>
				public DataConnection DataConnection {
						get {
								// Lazy creation means any property read, even IsReadOnly,
								// allocates a new connection from the manager if none exists yet.
								if (m_dataConnection == null) {
										m_dataConnection = NewDataConnection();
								}
								return m_dataConnection;
						}
				}

				/// <summary>
				/// Access the underlying RepositoryConnection
				/// </summary>
				/// <returns></returns>
				public ECSystem.Repository.RepositoryConnection GetECConnection()
				{
						return DataConnection.ECConnectionInternal;
				}

				/// <summary>
				/// Access the underlying ECSeission
				/// </summary>
				/// <returns></returns>
				public ECSession GetECSession()
				{
						return DataConnection.ECConnectionInternal.Session;
				}

				public bool IsReadOnly {
						get {
								return DataConnection.IsReadOnly;
						}
				}


				/// <summary>
				/// Gets the object space associated with the RepositoryConnection.
				/// </summary>
				public IObjectSpace ObjectSpace {
						get {
								return m_objectSpace;
						}
				}

				#region public methods

				protected void Open() {
								DataConnection.OpenInternal(false);
				}

				/// <summary>
				/// Opens an active connection i.e. the active model has been attached to the connection
				/// </summary>
				/// <param name="model"></param>
				protected void OpenActive(ActiveModel model) {
						DataConnection.OpenActiveInternal(model);
				}

				/// <summary>
				/// Close the RepositoryConnection.
				/// </summary>
				public void Close() {
						// The object space is disposed before the data connection is closed.
						if (m_objectSpace != null) {
								m_objectSpace.DisposeInternal();
						}

						// CloseInternal is called only when an EC connection exists. Reading
						// DataConnection here can itself create a new, unopened connection.
						if (DataConnection.ECConnectionInternal != null) {
								DataConnection.CloseInternal();
						}

						// After Close, ObjectSpace returns null, but the data connection object is
						// kept and reused by later calls.
						m_objectSpace = null;

				}

				#endregion

				#region ObjectSpace/ObjectCache support
				// used when we close the current data connection and create a new one to change the active model
				protected void CreateObjectSpaceWithListener(RuleProcessor processor)
				{
						// Disposes the old space before replacing it, so it gets no further
						// events; the rule processor has to be attached again to the new space.
						if (m_objectSpace != null)
						{
								m_objectSpace.DisposeInternal();
						}

						m_objectSpace = new MasterObjectSpace(this);

						if (processor != null)
						{
								m_objectSpace.AddTransactionChangeHandler(processor);
						}
				}
				#endregion

				internal DataConnection GetDataConnectionInternal() {
						return DataConnection;
				}
		}
}
