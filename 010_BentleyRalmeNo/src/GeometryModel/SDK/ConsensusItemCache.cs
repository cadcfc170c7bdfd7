/*
 * Static switches for the native consensus item cache. Each call fetches the native singleton
 * through GetInstance and forwards the flag, so no state is kept on the managed side.
 */
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel.SDK
{
    public class ConsensusItemCache
    {
        public static void StopClearingCache([MarshalAs(UnmanagedType.U1)] bool stop)
        {
            unsafe
            {
                Cif.GeometryModel.SDK.ConsensusItemCache.StopClearingCache(Bentley.Cif.GeometryModel.SDK.ConsensusItemCache.GetInstance(), stop);
            }
        }

        public static void SetCaching([MarshalAs(UnmanagedType.U1)] bool value)
        {
            unsafe
            {
                Cif.GeometryModel.SDK.ConsensusItemCache.SetCaching(Bentley.Cif.GeometryModel.SDK.ConsensusItemCache.GetInstance(), value);
            }
        }
    }
}
