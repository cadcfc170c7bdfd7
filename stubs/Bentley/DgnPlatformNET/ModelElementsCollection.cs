// Stand-in for the host's element scan of a model (Bentley.DgnPlatformNET.ModelElementsCollection). It walks the elements
// the model holds when the walk starts, so deleting while walking is safe.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.DgnPlatformNET.Elements;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ModelElementsCollection : IEnumerable<Element>
    {
        private readonly ModelData data;

        internal ModelElementsCollection(ModelData data)
        {
            this.data = data;
        }

        public IEnumerator<Element> GetEnumerator()
        {
            foreach (ElementData element in data.Elements.ToList())
                yield return Element.FromData(element);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
