// Stand-in for the host's COM view collection of a design file (Bentley.Interop.MicroStationDGN.Views): views 1-8.
using System.Collections;
using System.Linq;
using Bentley.Interop.MicroStationDGN;

namespace Bentley.Host.Com
{
    internal sealed class ViewsObject : Views
    {
        private readonly DesignData design;

        internal ViewsObject(DesignData design)
        {
            this.design = design;
        }

        public int Count
        {
            get { return 8; }
        }

        public View this[int Index]
        {
            get { return new ViewObject(Index, design); }
        }

        public IEnumerator GetEnumerator()
        {
            return Enumerable.Range(1, 8).Select(i => (View)new ViewObject(i, design)).GetEnumerator();
        }
    }
}
