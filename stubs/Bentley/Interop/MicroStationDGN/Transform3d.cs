// The host's COM interop declaration Bentley.Interop.MicroStationDGN.Transform3d, as 035_BoxCulvertBuilder declares it (its copy
// leaves 035's build; the Bentley stand-in compiles it once, without the TypeIdentifier marker of an embedded copy).
namespace Bentley.Interop.MicroStationDGN
{
    /// <summary>
    /// Point3d sits inside Transform3d, so both structs must keep this field order and packing to
    /// match the native layout. Transform3d is 96 bytes: three rows of a 24-byte Point3d plus an
    /// 8-byte translation.
    /// </summary>
    [global::System.Serializable]
    [global::System.Runtime.InteropServices.StructLayout(global::System.Runtime.InteropServices.LayoutKind.Sequential, Pack = 8)]
    [global::System.Runtime.InteropServices.Guid("A69B662F-CF05-4D8A-A50A-D46064C52ED6")]
    public struct Transform3d
    {
        /// <summary>
        /// Each row holds three coefficients followed by that axis's translation, e.g. x' =
        /// RowX.X*x + RowX.Y*y + RowX.Z*z + TranslationX.
        /// </summary>
        public Point3d RowX;
        public double TranslationX;
        public Point3d RowY;
        public double TranslationY;
        public Point3d RowZ;
        public double TranslationZ;
    }
}
