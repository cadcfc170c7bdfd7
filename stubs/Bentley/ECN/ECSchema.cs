// Stand-in for the host's native EC schema (Bentley.ECN.ECSchema): an opaque native object that managed code converts
// to its managed schema (Bentley.DgnPlatformNET.ECObjectConverter.Convert).
namespace Bentley.ECN
{
    public struct ECSchema
    {
    }
}
