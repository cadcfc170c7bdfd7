// Stand-in for the host's dimension style collection of a design file (Bentley.DgnPlatformNET.DimensionStyleCollection).
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class DimensionStyleCollection : IEnumerable<DimensionStyle>
    {
        private readonly List<DimensionStyle> styles;

        internal DimensionStyleCollection(DesignData design)
        {
            styles = design.Properties.Keys.Where(k => k.StartsWith(Bentley.Host.Com.DimensionStyleObject.Prefix))
                .Select(k => new DimensionStyle(k.Substring(Bentley.Host.Com.DimensionStyleObject.Prefix.Length))).ToList();
        }

        public IEnumerator<DimensionStyle> GetEnumerator() { return styles.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
