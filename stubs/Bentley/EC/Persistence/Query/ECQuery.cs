// Stand-in for the host's EC query (Bentley.EC.Persistence.Query.ECQuery): the classes searched and whether all their
// properties are selected.
using Bentley.ECObjects.Schema;

namespace Bentley.EC.Persistence.Query
{
    public class ECQuery
    {
        public ECQuery(params IECClass[] searchClasses)
        {
            SearchClasses = searchClasses ?? new IECClass[0];
        }

        public IECClass[] SearchClasses { get; }

        public SelectCriteria SelectClause { get; } = new SelectCriteria();
    }
}
