// Stand-in for the civil engine's Bentley.RalmeNo.Model.DataAccess.DgnPersistenceManager (declared in no part): the
// manager of the persistence connections to the design files, whose active connection gives an element's EC object key.
// The engine's persistence store is not rebuilt: no element of the host's design files has an EC object, so no key is
// found.
namespace Bentley.RalmeNo.Model.DataAccess
{
    public sealed class DgnPersistenceManager
    {
        private static readonly DgnPersistenceManager s_instance = new DgnPersistenceManager();

        private DgnPersistenceManager()
        {
            ActiveConnection = new DgnPersistenceConnection();
        }

        public static DgnPersistenceManager GetInstance()
        {
            return s_instance;
        }

        public DgnPersistenceConnection ActiveConnection { get; private set; }
    }
}
