// Stand-in for the host's managed coordinate system (Bentley.GeoCoordinatesNET.BaseGCS), which wraps a native
// coordinate system object (its peer).
using System;

namespace Bentley.GeoCoordinatesNET
{
    public class BaseGCS : IDisposable
    {
        public BaseGCS(IntPtr peer)
        {
            Peer = peer;
        }

        /// <summary>The native coordinate system this object wraps; zero once disposed.</summary>
        public IntPtr Peer { get; private set; }

        protected virtual void Dispose(bool disposing)
        {
            Peer = IntPtr.Zero;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
