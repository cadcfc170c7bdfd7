// Stand-in for the host's native DgnModelRef (Bentley.DgnPlatform.DgnModelRef): an opaque native object that managed wrappers
// only point at (Bentley.DgnPlatformNET.DgnModelRef.GetNative hands out the stand-in's handle for a model).
namespace Bentley.DgnPlatform
{
    public struct DgnModelRef
    {
    }
}
