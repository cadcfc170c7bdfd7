// Stand-in for the host's level handle enumerator (Bentley.DgnPlatformNET.LevelHandleEnumerator): the levels of a
// LevelHandleCollection in order.
using System.Collections;
using System.Collections.Generic;

namespace Bentley.DgnPlatformNET
{
    /// <summary>
    /// Steps an index from -1 through the list; Reset returns it to -1, and Dispose does nothing.
    /// </summary>
    public class LevelHandleEnumerator : IEnumerator<LevelHandle>
    {
        private readonly List<LevelHandle> handles;
        private int index = -1;

        internal LevelHandleEnumerator(List<LevelHandle> handles)
        {
            this.handles = handles;
        }

        public LevelHandle Current
        {
            get { return handles[index]; }
        }

        object IEnumerator.Current { get { return Current; } }

        public bool MoveNext()
        {
            return ++index < handles.Count;
        }

        public void Reset()
        {
            index = -1;
        }

        public void Dispose()
        {
        }
    }
}
