// Stand-in for the legacy civil SDK's native port CsMcdSSSDK (namespace Bentley.InRoads.Sdk): its functions, declared without bodies
// (the native SDK is not in the tree).
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.InRoads.Sdk
{
    internal static partial class CsMcdSSSDK
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoAlignmentInfoSet(void* p0, void* p1, void* p2, void* p3);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoCountNumberOfCantAlignments(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoCountNumberOfElements(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoDeleteCogoPointByName(void* p0, void* p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoDeleteElement(void* p0, void* p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe Bentley.InRoads.Sdk.ALGele* scadSDK_cogoElementByIndex(Bentley.InRoads.Sdk.ALGalign* p0, int p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe Bentley.InRoads.Sdk.ALGele* scadSDK_cogoElementFirst(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoElementType(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoGetAlignmentModified(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoHorizontalElementSetName(void* p0, void* p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoIsValidAlignmentPointer(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoRemoveCantAlignment(void* p0, void* p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoSetActiveCantAlignment(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoSetAlignmentModified(void* p0, int p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoVerticalGetIsCrest(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoVerticalGetIsSag(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_cogoVerticalGetIsUnsymetrical(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrAddStyle(void* p0, void* p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrGetPointCount(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrGetStyleCount(void* p0);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrIsDiscontinuity(void* p0, int p1);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrMovePoints(void* p0, int p1, int p2, double p3, double p4, double p5);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrRemovePoints(void* p0, int p1, int p2);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrRemoveStyles(void* p0, int p1, int p2);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrSetDiscontinuity(void* p0, int p1, int p2);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        internal static extern unsafe int scadSDK_ftrSetStyle(void* p0, int p1, void* p2);
    }
}
