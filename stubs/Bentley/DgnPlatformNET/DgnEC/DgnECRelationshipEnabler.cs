// Stand-in for the host's writer of EC relationships on elements (Bentley.DgnPlatformNET.DgnEC.DgnECRelationshipEnabler;
// 216_Signals relates a signal's item to its label's): a relationship between two elements' item instances is kept on the
// source element as "<relationship class>" = the target element's id.
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public class DgnECRelationshipEnabler
    {
        private readonly IECRelationshipClass relationshipClass;

        internal DgnECRelationshipEnabler(IECRelationshipClass relationshipClass)
        {
            this.relationshipClass = relationshipClass;
        }

        public StatusInt CreateRelationshipOnElement(IECRelationshipInstance relationship)
        {
            IDgnECInstance source = relationship.Source as IDgnECInstance;
            IDgnECInstance target = relationship.Target as IDgnECInstance;
            if (source == null || target == null || source.Element == null || target.Element == null)
                return StatusInt.Error;
            source.Element.Data.Values[relationshipClass.Name] = target.Element.ElementId.ToString(System.Globalization.CultureInfo.InvariantCulture);
            return StatusInt.Success;
        }
    }
}
