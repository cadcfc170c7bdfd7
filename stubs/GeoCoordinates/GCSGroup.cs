// Stand-in for the host's coordinate system group (Bentley.GeoCoordinatesNET.GCSGroup): a named group of the library,
// the key names of its members, and the members themselves when enumerated.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.GeoCoordinatesNET
{
    public class GCSGroup : IEnumerable<BaseGCS>
    {
        public GCSGroup(string name)
        {
            Name = name;
            Description = string.Empty;
        }

        public string Name { get; }

        public string Description { get; set; }

        /// <summary>The key names of the group's coordinate systems, in library order.</summary>
        public IList<string> MemberNames
        {
            get { return CoordinateSystemLibrary.Systems.Where(s => s.Group == Name).Select(s => s.Name).ToList(); }
        }

        public IEnumerator<BaseGCS> GetEnumerator()
        {
            foreach (string name in MemberNames)
                yield return new BaseGCS(name);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
