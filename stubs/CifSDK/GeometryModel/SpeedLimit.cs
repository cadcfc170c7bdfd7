// Stand-in for the civil engine's native Bentley.Cif.GeometryModel.SDK.SpeedLimit: an opaque native object that the managed SDK facade
// (010_BentleyRalmeNo) points at; the functions over it are native and declared without bodies in 010's Module1.
namespace Bentley.Cif.GeometryModel.SDK
{
    public struct SpeedLimit
    {
        public enum Location : int { }
    }
}
