// Stand-in for the host view's native pointer and number (Bentley.DgnPlatformNET.Viewport.GetNativeP, ViewNumber), for
// 005_BentleyRalmeNoDgn's MstnViewport: the stand-in has one view, number 0; its pointer is the handle native code knows
// it by.
namespace Bentley.DgnPlatformNET
{
    public partial class Viewport
    {
        public int ViewNumber
        {
            get { return 0; }
        }

        public unsafe void* GetNativeP()
        {
            return NativeWrapperHandles.Of(this, false);
        }
    }
}
