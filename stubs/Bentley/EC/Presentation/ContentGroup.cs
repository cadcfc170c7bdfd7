// Stand-in for the host's content group (Bentley.EC.Presentation.ContentGroup): the columns a content view shows.
using System.Collections.Generic;

namespace Bentley.EC.Presentation
{
    public class ContentGroup
    {
        public List<FieldDisplayInfo> FieldDisplayInfos { get; set; }
    }
}
