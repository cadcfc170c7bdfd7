// Stand-in for the host's EC instance held in a design file (Bentley.DgnPlatformNET.DgnEC.IDgnECInstance): enumerates
// the values of its class's properties.
using System.Collections.Generic;
using Bentley.ECObjects.Instance;

namespace Bentley.DgnPlatformNET.DgnEC
{
    public interface IDgnECInstance : IECInstance, IEnumerable<IECPropertyValue>
    {
        /// <summary>The element holding the instance; null for a file's or a model's own properties.</summary>
        Elements.Element Element { get; }
    }
}
