// Stand-in for the host's schema context of a repository connection (Bentley.EC.Persistence.ISchemaContext): the schemas
// the repository holds; handed to ECObjects.LocateSchema as its context to find them.
using System.Collections.Generic;
using Bentley.ECObjects.Schema;

namespace Bentley.EC.Persistence
{
    public interface ISchemaContext
    {
        IEnumerable<IECSchema> Schemas { get; }
    }
}
