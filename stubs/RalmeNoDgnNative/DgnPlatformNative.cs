// Stand-in for the host's native Bentley::DgnPlatform objects that 005_BentleyRalmeNoDgn points at (view context, view
// output, sprites, cut planes, display parameters, element descriptors, control points, text blocks, the host object):
// opaque native objects; the functions 005 calls on them are native and declared without bodies.
using System.Runtime.CompilerServices;
using System.Security;

namespace Bentley.DgnPlatform
{
    /// <summary>
    /// Like every struct in this file, it has no fields, so its size and layout are not those of
    /// the host's native object, and only a pointer to it carries meaning.
    /// </summary>
    public unsafe struct ViewContext
    {
        /// <summary>
        /// Marked unmanaged with no body, and nothing here links in native code for them, unlike
        /// the host, where these calls run its native functions.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void PushTransform(Bentley.Transform* transform);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void PopTransformClip();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern int GetDrawPurpose();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern DgnModelRef* GetRootModel();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern ElemDisplayParams* GetDisplayParamsCP();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void CookDisplayParams();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern int GetCurrentHiliteState();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern bool IsViewIndependent();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern bool Is3dView();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern bool IsCameraOn();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetLocatePriority(int priority);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void SetNonSnappable(bool unsnappable);
    }

    public struct IViewOutput
    {
    }

    public struct ISprite
    {
    }

    public struct ICutPlane
    {
    }

    public struct ElemDisplayParams
    {
    }

    public struct MSElement
    {
    }

    public struct MSElementDescr
    {
    }

    public struct EditElementHandle
    {
    }

    public struct TextBlock
    {
    }

    public struct ISolidKernelEntity
    {
    }

    public struct NamedBoundary
    {
    }

    public struct NamedBoundaryGroup
    {
    }

    public struct DgnECInstance
    {
    }

    public struct DgnModel
    {
    }

    public struct ModelInfo
    {
    }

    public struct DgnPlatformLib
    {
        public struct Host
        {
        }
    }

    /// <summary>The host's drag manipulator over control points.</summary>
    public struct PointDragManipulator
    {
        public enum ControlState
        {
            Normal,
            Hot,
        }

        public struct ControlPoint
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            public extern void SetControlState(ControlState state);
        }
    }

    /// <summary>A detailing symbol's arrow control point (derives from PointDragManipulator::ControlPoint).</summary>
    public struct DetailingSymbolControlArrow
    {
    }

    public unsafe struct LRFProviderManager
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern LRFProviderManager* GetInstance();
    }

    /// <summary>The point-cloud fence of the active session.</summary>
    public unsafe struct IPointCloudFence
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern bool HasActiveFence(LRFProviderManager* manager);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern void ClearActiveFence(LRFProviderManager* manager);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern int GetLastSelectedView(Bentley.Cif.Dgn.Session* session);
    }
}

namespace Bentley.DgnPlatform.CIF
{
    /// <summary>A point definition (144 native bytes; its first 16-bit field is the type).</summary>
    public struct PointDefinition
    {
    }
}

namespace Bentley.DgnPlatform
{
    public struct ICachedDraw
    {
    }

    public struct QvElem
    {
    }
}
