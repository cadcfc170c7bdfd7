// Stand-in for the host's COM locate criteria object: the element types a locate command accepts.
using System.Collections.Generic;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class LocateCriteriaObject : LocateCriteria
    {
        private HashSet<MsdElementType> types;

        public void ExcludeAllTypes()
        {
            types = new HashSet<MsdElementType>();
        }

        public void IncludeType(MsdElementType Type)
        {
            if (types == null)
                types = new HashSet<MsdElementType>();
            types.Add(Type);
        }

        /// <summary>Whether an element of this type is located (every type while no type was excluded).</summary>
        internal bool Accepts(MsdElementType type)
        {
            return types == null || types.Contains(type);
        }
    }
}
