using APP.PeltelinSigns;
using Bentley.Interop.MicroStationDGN;
using System;

namespace BraviLia
{
    /// <summary>
    /// Sets PeltelinSigns.IsPlacementCmd for the lifetime of a using block and clears it again on
    /// Dispose.
    /// </summary>
    internal class SuspendElementEventHandler : IDisposable
    {
        public SuspendElementEventHandler()
        {
            // This is a single static flag, so nested instances are not counted and the first
            // Dispose clears it for the outer one too.
            PeltelinSigns.IsPlacementCmd = true;
        }

        #region IDisposable Support
        private bool disposedValue = false; // To detect redundant calls

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    PeltelinSigns.IsPlacementCmd = false;
                }
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
        }
        #endregion
    }
}
