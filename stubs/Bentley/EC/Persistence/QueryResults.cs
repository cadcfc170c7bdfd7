// Stand-in for the host's results of an EC query (Bentley.EC.Persistence.QueryResults): the instances found, in order.
using System.Collections;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.EC.Persistence
{
    public class QueryResults : IEnumerable<IECInstance>, System.IDisposable
    {
        private readonly List<IECInstance> instances;

        public QueryResults(IEnumerable<IECInstance> instances)
        {
            this.instances = new List<IECInstance>(instances);
        }

        /// <summary>Every instance found (the stand-in keeps them in one page).</summary>
        public IEnumerable<IECInstance> ElementsInAllPages
        {
            get { return instances; }
        }

        public void Dispose()
        {
        }

        public int Count
        {
            get { return instances.Count; }
        }

        public IECInstance this[int index]
        {
            get { return instances[index]; }
        }

        public IEnumerator<IECInstance> GetEnumerator()
        {
            return instances.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
