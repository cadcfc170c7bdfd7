// Stand-in for the host's found EC instances (Bentley.DgnPlatformNET.DgnEC.DgnECInstanceCollection).
using System.Collections;
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public class DgnECInstanceCollection : IEnumerable<IDgnECInstance>
    {
        private readonly List<IDgnECInstance> instances;

        internal DgnECInstanceCollection(IEnumerable<IDgnECInstance> instances)
        {
            this.instances = new List<IDgnECInstance>(instances);
        }

        public IEnumerator<IDgnECInstance> GetEnumerator()
        {
            return instances.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
