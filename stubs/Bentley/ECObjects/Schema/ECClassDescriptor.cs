// Stand-in for the host's description of a class in a schema analysis (Bentley.ECObjects.Schema.ECClassDescriptor): the
// relationships it takes part in, each directed from the class.
using System.Collections.Generic;

namespace Bentley.ECObjects.Schema
{
    public class ECClassDescriptor
    {
        public ECClassDescriptor(IECClass ecClass, IList<DirectedRelationship> directedRelationships)
        {
            Class = ecClass;
            DirectedRelationships = directedRelationships;
        }

        public IECClass Class { get; }
        public IList<DirectedRelationship> DirectedRelationships { get; }
    }
}
