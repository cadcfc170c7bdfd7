using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.GeometryNET.Unsafe;
namespace Bentley.Cif.LinearGeometry
{
    /// <summary>
    /// Identifies curve types of curves in a CurveSet.
    /// </summary>
    [NativeCppClass]
    [StructLayout(LayoutKind.Explicit, Size = 2)]
    internal struct BcCurveSetInfo
    {
        /// <summary>
        /// The layout is fixed at 2 bytes so that it matches the native type exactly. Do not add
        /// fields or change the size.
        /// </summary>
        [FieldOffset(0)]
        private short curveTypes;

        /// <summary>
        /// Resets the given curve set information.
        /// </summary>
        /// <param name="curveSetInfo">The curve set information to reset.</param>
        public static unsafe void Reset(BcCurveSetInfo* curveSetInfo)
        {
            // The reset is done natively through the pointer, so the caller must pass a valid
            // pinned or unmanaged address.
            Module1.pb(curveSetInfo);
        }
    }
}
