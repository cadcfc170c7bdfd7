// Stand-in for the host's COM scan criteria (Bentley.Interop.MicroStationDGN.ElementScanCriteria): which element types
// and levels a model scan returns. Every element of the stand-in is visible and drawn, so IncludeOnlyVisible and ExcludeNonGraphical
// leave all of them in.
using System.Collections.Generic;
using Bentley.Host.Com;

namespace Bentley.Interop.MicroStationDGN
{
    public class ElementScanCriteria
    {
        private HashSet<string> types;
        private HashSet<string> levels;

        public void ExcludeAllLevels()
        {
            levels = new HashSet<string>(System.StringComparer.OrdinalIgnoreCase);
        }

        public void IncludeLevel(Level Level)
        {
            if (levels != null)
                levels.Add(Level.Name);
        }

        internal bool AcceptsLevel(string level)
        {
            return levels == null || levels.Contains(level);
        }

        /// <summary>Back to accepting every type and level.</summary>
        public void Reset()
        {
            types = null;
            levels = null;
        }

        public void ExcludeAllTypes()
        {
            types = new HashSet<string>();
        }

        public void IncludeOnlyVisible()
        {
        }

        /// <summary>Leaves out elements that are not drawn; the stand-in's elements all are.</summary>
        public void ExcludeNonGraphical()
        {
        }

        public void IncludeType(MsdElementType Type)
        {
            if (types != null)
                types.Add(ElementObject.TypeName(Type));
        }

        internal bool Accepts(string type)
        {
            return types == null || types.Contains(type);
        }
    }
}
