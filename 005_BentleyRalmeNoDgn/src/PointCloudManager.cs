/*
 * Static helpers over the native point-cloud fence. They report whether a fence is active, clear
 * it only when one is, and read the last selected view with negative results clamped to zero.
 * FenceFromView without arguments uses that clamped view. Instances hold no state: the
 * constructor, CleanupImpl and Dispose(bool) do nothing.
 */
using Bentley.DgnPlatform;
using System;
using System.Runtime.CompilerServices;

using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

using System.Runtime;

namespace Bentley.RalmeNo.Dgn
{
    internal partial class PointCloudManager : IDisposable
    {
        public PointCloudManager()
        {
        }
        private void CleanupImpl()
        {
        }

		[return: MarshalAs(UnmanagedType.U1)]
		public static unsafe bool FenceIsActive()
		{
			return IPointCloudFence.HasActiveFence(LRFProviderManager.GetInstance());
		}

		public static unsafe void FenceClear()
		{
			// The fence is cleared only after the check confirms one is active.
			if (IPointCloudFence.HasActiveFence(LRFProviderManager.GetInstance()))
			{
				IPointCloudFence.ClearActiveFence(LRFProviderManager.GetInstance());
			}
		}

		public static unsafe int GetLastSelectedView()
		{
			int lastSelectedView = IPointCloudFence.GetLastSelectedView(Bentley.Cif.Dgn.Session.GetInstance());
			int result;
			// Any negative view number becomes 0; for example, -1 returns 0 and 3 returns 3.
			if (lastSelectedView < 0)
			{
				result = 0;
			}
			else
			{
				result = lastSelectedView;
			}
			return result;
		}

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool FenceFromView()
        {
            // Uses the clamped last selected view, so the view number passed on is never negative.
            return PointCloudManager.FenceFromView(PointCloudManager.GetLastSelectedView());
        }

        /// <summary>
        /// Release the current object
        /// </summary>
        /// <param name="disposing">
        /// Flag to indicate if this object is disposing `(true) or finalizing (false).
        /// </param>
        protected virtual void Dispose(bool disposing)
        {
        }

        /// <summary>
        /// Release the current object
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
