// Stand-in for the host's factory of the EC persistence service (Bentley.EC.Persistence.PersistenceServiceFactory): one
// service for the process.
namespace Bentley.EC.Persistence
{
    public static class PersistenceServiceFactory
    {
        private static readonly object sync = new object();
        private static PersistenceService service;

        public static PersistenceService GetService()
        {
            lock (sync)
                return service ?? (service = new PersistenceService());
        }
    }
}
