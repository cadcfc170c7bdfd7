// Stand-in for the host's text style collection of a design file (Bentley.DgnPlatformNET.TextStyleCollection).
using System.Collections;
using System.Collections.Generic;
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    public class TextStyleCollection : IEnumerable<DgnTextStyle>
    {
        private readonly IEnumerable<DgnTextStyle> styles;

        internal TextStyleCollection(DesignData design)
        {
            styles = DgnTextStyle.Of(design);
        }

        public IEnumerator<DgnTextStyle> GetEnumerator() { return styles.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
