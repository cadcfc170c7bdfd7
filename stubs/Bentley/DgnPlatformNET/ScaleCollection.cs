// Stand-in for the host's scale list (Bentley.DgnPlatformNET.ScaleCollection): the full-size scale and the engineering
// scales 1"=10' to 1"=100' (prescale: inches of the foot times the feet an inch stands for), sorted by prescale.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Bentley.DgnPlatformNET
{
    public class ScaleCollection : IEnumerable<ScaleDefinition>
    {
        private readonly List<ScaleDefinition> scales;

        public ScaleCollection(ScaleIteratorOptions options)
        {
            scales = new List<ScaleDefinition> { new ScaleDefinition("FULL SIZE 1 = 1", 1) };
            scales.AddRange(new[] { 10, 20, 30, 40, 50, 60, 100 }.Select(feet => new ScaleDefinition("1\"=" + feet + "'", feet * 12)));
        }

        public IEnumerator<ScaleDefinition> GetEnumerator() { return scales.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
