// Stand-in for the host's content model over instances held in memory (Bentley.EC.Presentation.InMemoryContentModelAdapter):
// the rows are the instances given (the list itself, so rows added to it later are seen on reload).
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECSystem.Session;

namespace Bentley.EC.Presentation
{
    public class InMemoryContentModelAdapter : ContentModelAdapter
    {
        private readonly IList<IECInstance> instances;

        public InMemoryContentModelAdapter(ContentGroup contentGroup, ECSession session, int pageSize, IList<IECInstance> instances)
            : base(contentGroup)
        {
            this.instances = instances;
        }

        public override IList<IECInstance> Rows
        {
            get { return instances; }
        }
    }
}
