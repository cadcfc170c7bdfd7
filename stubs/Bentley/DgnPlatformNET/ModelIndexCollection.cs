// Stand-in for the host's model index of a design file (Bentley.DgnPlatformNET.ModelIndexCollection): one entry a model.
using System.Collections;
using System.Collections.Generic;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ModelIndexCollection : IEnumerable<ModelIndex>
    {
        private readonly DesignData design;

        internal ModelIndexCollection(DesignData design)
        {
            this.design = design;
        }

        public IEnumerator<ModelIndex> GetEnumerator()
        {
            for (int i = 0; i < design.Models.Count; i++)
                yield return new ModelIndex(new ModelId(i), design.Models[i].Name);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
