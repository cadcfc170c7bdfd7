// Stand-in for the host's level handle collection (Bentley.DgnPlatformNET.LevelHandleCollection) a file level cache
// gives: its levels, enumerated by a LevelHandleEnumerator.
using System.Collections;
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET
{
    public class LevelHandleCollection : IEnumerable<LevelHandle>
    {
        private readonly List<LevelHandle> handles;

        internal LevelHandleCollection(List<LevelHandle> handles)
        {
            this.handles = handles;
        }

        public IEnumerator<LevelHandle> GetEnumerator()
        {
            return new LevelHandleEnumerator(handles);
        }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
