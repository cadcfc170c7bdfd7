// Stand-in for the host's COM element cache of a model (Bentley.Interop.MicroStationDGN.ElementCache, a model's
// GraphicalElementCache): the model's elements in the order they were added.
using System.Linq;
using Bentley.Host;

namespace Bentley.Interop.MicroStationDGN
{
    internal partial class ElementCache : global::MicroStationDGN.ElementCache
    {
        private readonly ModelData model;

        internal ElementCache(ModelData model)
        {
            this.model = model;
        }

        /// <summary>The element added last to the model, or null when it has none.</summary>
        global::MicroStationDGN.Element global::MicroStationDGN.ElementCache.GetLastValidElement()
        {
            return (global::MicroStationDGN.Element)GetLastValidElement();
        }

        public Element GetLastValidElement()
        {
            ElementData last = model.Elements.LastOrDefault();
            return last == null ? null : (Element)Bentley.Host.Com.ElementObject.From(last);
        }
    }
}
