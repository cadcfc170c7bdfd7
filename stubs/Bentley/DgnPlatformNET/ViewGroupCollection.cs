// Stand-in for the host's view groups of a design file (Bentley.DgnPlatformNET.ViewGroupCollection): the active group
// (the file's views) and making a group active.
using System.Runtime.CompilerServices;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class ViewGroupCollection
    {
        private static readonly ConditionalWeakTable<DesignData, ViewGroup> active = new ConditionalWeakTable<DesignData, ViewGroup>();
        private readonly DesignData design;

        internal ViewGroupCollection(DesignData design)
        {
            this.design = design;
        }

        public ViewGroup GetActive()
        {
            return active.GetValue(design, d => new ViewGroup(d, "Views"));
        }

        public StatusInt MakeActive(ViewGroup viewGroup, bool updateViews)
        {
            active.Remove(design);
            active.Add(design, viewGroup);
            return StatusInt.Success;
        }
    }
}
