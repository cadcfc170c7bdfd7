// Stand-in for the host's EC relationship instance (Bentley.ECObjects.Instance.ECRelationshipInstance): an instance of a
// relationship class with its source and target instances.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public class ECRelationshipInstance : ECDInstance, IECRelationshipInstance
    {
        public ECRelationshipInstance(IECRelationshipClass relationshipClass)
            : base(relationshipClass)
        {
        }

        public IECInstance Source { get; set; }
        public IECInstance Target { get; set; }
    }
}
