// Stand-in for the host text block's native pointer (Bentley.DgnPlatformNET.TextBlock.GetNativeP), for
// 005_BentleyRalmeNoDgn's graphic drawer: the handle native code knows the text block by.
namespace Bentley.DgnPlatformNET
{
    public partial class TextBlock
    {
        public unsafe void* GetNativeP()
        {
            return NativeWrapperHandles.Of(this, false);
        }
    }
}
