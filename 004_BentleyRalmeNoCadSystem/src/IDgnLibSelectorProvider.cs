/*
 * Adds to the DgnLib config provider a call that loads a set of DgnFile libraries and returns a
 * bool.
 */
using System.Collections.Generic;
using Bentley.DgnPlatformNET;

namespace Bentley.RalmeNo.CadSystem
{

    public interface IDgnLibSelectorProvider : IDgnLibConfigProvider
    {
        bool LoadDgnLibs(IEnumerable<DgnFile> dgnlibs);
    }
}
