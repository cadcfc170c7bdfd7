/*
 * Keeps one lazily created connection in a static field. Callers point it either at an active
 * model or at a file path. Both routes set a connection property, open the connection, then create
 * the object space with the given rule processor as its listener.
 */
using Bentley.RalmeNo.Objects.DataAccess;

namespace Bentley.RalmeNo.Objects.DataAccess
{
    internal class ActiveRepositoryConnection : RepositoryConnection
    {
        private static ActiveRepositoryConnection s_activeCADRepositoryConnection;

        /// <summary>
        /// Private, so the Instance getter is the only place that constructs one; passes null to
        /// the base.
        /// </summary>
        private ActiveRepositoryConnection() : base(null) { }

        public static ActiveRepositoryConnection Instance
        {
            get
            {
                if (null == s_activeCADRepositoryConnection)
                {
                    s_activeCADRepositoryConnection = new ActiveRepositoryConnection();
                }
                return s_activeCADRepositoryConnection;
            }
        }

        public void SetRepository(ActiveModel model, RuleProcessor processor)
        {
            // This flag is set before OpenActive runs.
            DataConnection.SetConnectionProperty(ConnectionProperty.UseActiveConnection, true);
            OpenActive(model);
            CreateObjectSpaceWithListener(processor);
        }

        public void SetRepository(string filePath, RuleProcessor processor)
        {
            DataConnection.SetConnectionProperty(ConnectionProperty.Location, filePath);
            DataConnection.OpenInternal(true);
            CreateObjectSpaceWithListener(processor);
        }

        protected internal override bool IsActive => true;
    }
}
