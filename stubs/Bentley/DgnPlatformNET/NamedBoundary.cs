// Stand-in for the host's named boundary (Bentley.DgnPlatformNET.NamedBoundary), for 194_ORDGeotechnicalTools: a graphic
// element of a model (a shape) that carries a boundary name, kept in its values as "NamedBoundary".
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public partial class NamedBoundary
    {
        internal const string NameValue = "NamedBoundary";
        private readonly ElementData data;

        internal NamedBoundary(ElementData data)
        {
            this.data = data;
        }

        public string Name
        {
            get { return data.Values[NameValue]; }
        }

        /// <summary>The boundary's element, as the model holds it now.</summary>
        public Elements.Element GraphicalElement
        {
            get { return Elements.Element.FromData(data); }
        }
    }
}
