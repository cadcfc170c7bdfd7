// The halves of this assembly's wrapper classes that no file holds: the members that reach the host's native view,
// viewport, sprite, cut plane, display parameters and element descriptors are declared without bodies (the native host is
// not in the tree, so they cannot run here); the few that hold only managed state are written.
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Dgn
{
    public partial class MstnViewport
    {
        /// <summary>
        /// Takes no arguments and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void SetDefaultSymbology();

        /// <summary>
        /// Takes colors as indices and the line code as a uint. MstnViewDraw.SetSymbology takes
        /// TransparentColor values instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void SetSymbologyIndexed(int lineColorIndex, int fillColorIndex, int lineWeight, uint lineCode);

        /// <summary>
        /// The coordinate conversions come in inverse pairs: NPC and view, NPC and root, root and
        /// view, active and view, active and root, view and screen. Each takes a DPoint3d by value
        /// and returns a new one, so the argument is left unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d NpcToView(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d ViewToNpc(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d NpcToRoot(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d RootToNpc(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d RootToView(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d ViewToRoot(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d ActiveToView(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d ViewToActive(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d ActiveToRoot(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d RootToActive(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d ViewToScreen(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d ScreenToView(DPoint3d point);

        /// <summary>
        /// Inverse pair between meters and UORs, each taking and returning a DPoint3d by value.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d FullMetersToUors(DPoint3d point);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint3d FullUorsToMeters(DPoint3d point);

        /// <summary>
        /// Returns a two-coordinate point from a three-coordinate root point.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPoint2d RootToView2d(DPoint3d rootPt);

        /// <summary>
        /// DrawSpriteOutline reads only its X, using it as the divisor that turns sprite pixels
        /// into view units.
        /// </summary>
        public virtual extern DPoint3d Scale
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// RotationMatrix, Origin, ViewRange and Delta are read-only native values.
        /// </summary>
        public virtual extern DMatrix3d RotationMatrix
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        public virtual extern DPoint3d Origin
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        public virtual extern DRange3d ViewRange
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        public virtual extern DPoint3d Delta
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// A read-only double.
        /// </summary>
        public virtual extern double ActiveZ
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// An int; MstnViewOutput.DPI gives a Size with separate width and height instead.
        /// </summary>
        public virtual extern int ViewportDPI
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        public virtual extern DMap4d RootToViewMap
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// Typed object, as MstnViewContext.CurrentModel is.
        /// </summary>
        public virtual extern object RootModel
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// The only property of this viewport here that can also be set.
        /// </summary>
        public virtual extern bool IsOn
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            set;
        }

        /// <summary>
        /// FitContent takes no range, while ChangeAreaFromFit takes the min and max corners
        /// explicitly.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void FitContent();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void ChangeAreaFromFit(DPoint3d min, DPoint3d max);

        /// <summary>
        /// Takes no arguments and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void Update();

        /// <summary>
        /// Reports success as the bool result and passes the converted range back through the out
        /// parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern bool GetRangeInViewportFromRange(DRange3d range, out DRange3d viewRange);

        /// <summary>
        /// GetViewFlags returns the flags by value. SetViewFlags takes them by ref, so the native
        /// side works on the caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern ViewPortFlags GetViewFlags();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void SetViewFlags(ref ViewPortFlags vpFlags);

        /// <summary>
        /// Returns a double for the point given; MstnViewContext has a method with the same
        /// signature.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern double GetPixelSizeAtPoint(DPoint3d pt);

        /// <summary>
        /// Returns a bool for the point given.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern bool IsPointVisible(DPoint3d pt);
    }

    public partial class MstnViewContext
    {
        /// <summary>
        /// Returns the viewport through the IViewport interface, the type DrawSpriteOutline and
        /// DetailingSymbolControlArrow take.
        /// </summary>
        public virtual extern IViewport Viewport
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// Typed object, as MstnViewport.RootModel is.
        /// </summary>
        public virtual extern object CurrentModel
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// The 2d styled line string comes with and without a closed flag, and both forms take a
        /// zDepth.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledLineString2d(DPoint3d[] pts, double zDepth);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledLineString2d(DPoint3d[] pts, double zDepth, bool closed);

        /// <summary>
        /// The 3d forms match the 2d ones without the zDepth.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledLineString3d(DPoint3d[] pts);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledLineString3d(DPoint3d[] pts, bool closed);

        /// <summary>
        /// The short form takes origin, orientation, two radii and zDepth. The long form adds start
        /// and sweep before zDepth.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledArc2d(DPoint3d origin, double orientation, double r0, double r1, double zDepth);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledArc2d(DPoint3d origin, double orientation, double r0, double r1, double start, double sweep, double zDepth);

        /// <summary>
        /// One form takes origin, two radii, start and sweep; the other adds a DMatrix3d after the
        /// origin.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledArc3d(DPoint3d origin, double r0, double r1, double start, double sweep);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledArc3d(DPoint3d origin, DMatrix3d quaternionMatrix, double r0, double r1, double start, double sweep);

        /// <summary>
        /// The 2d form takes a zDepth and the 3d form does not.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledCurveVector2d(CurveVector curve, double zDepth);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawStyledCurveVector3d(CurveVector curve);

        /// <summary>
        /// Same pattern as MstnViewport.GetRangeInViewportFromRange, plus an int pixel expansion.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern bool GetUpdateRangeFromRange(DRange3d range, out DRange3d updateRange, int pixelExpansion);

        /// <summary>
        /// Takes a ComplexType and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void SetComplexSymbology(ComplexType type);

        /// <summary>
        /// Takes a DTransform3d by value. ITransformHandler.PushTransform takes a raw Transform
        /// pointer instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void PushTransform(DTransform3d transform);

        /// <summary>
        /// Takes a DPoint3d origin and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void PushViewIndependentOrigin(DPoint3d origin);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern double GetPixelSizeAtPoint(DPoint3d pt);
    }

    public partial class MstnSprite
    {
        /// <summary>
        /// A point in pixels, read twice per call by DrawSpriteOutline to offset the box from the
        /// location.
        /// </summary>
        public virtual extern System.Drawing.Point HotSpot
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// A size in pixels; DrawSpriteOutline subtracts the hot spot from its width and height.
        /// </summary>
        public virtual extern System.Drawing.Size Size
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// Wraps a native sprite; an owned one is released through the host's release marshaller when disposed, a
        /// borrowed one (as MstnManipulatorUtils hands out) never.
        /// </summary>
        public unsafe MstnSprite(Bentley.DgnPlatform.ISprite* sprite, bool owned)
        {
            // The sprite pointer is stored whether owned or not.
            m_sprite = sprite;
            // The release marshaller is fetched only for an owned sprite. For a borrowed sprite
            // the field is left unset by this constructor.
            if (owned)
                m_marshaller = NativeMethods.GetReleaseMarshaller();
        }

        /// <summary>
        /// Forwards to Cleanup and adds nothing else.
        /// </summary>
        private void CleanupImpl()
        {
            Cleanup();
        }
    }

    public partial class MstnCutPlane
    {
        /// <summary>
        /// Read-only bool.
        /// </summary>
        public virtual extern bool IsForwardFacing
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// Read-only int.
        /// </summary>
        public virtual extern int Index
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// Takes the plane by ref and also returns a DPlane3d, and inLocalCoordinates defaults to
        /// true.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern DPlane3d GetPlane(ref DPlane3d plane, bool inLocalCoordinates = true);

        /// <summary>
        /// All three results come back through out parameters, so a caller needs no initial values.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void GetClipRange(out ClipMask clipMask, out DRange2d range, out DMatrix3d matrix);
    }

    internal partial class MstnViewOutput
    {
        /// <summary>
        /// Returns a Size with separate horizontal and vertical values.
        /// </summary>
        public virtual extern System.Drawing.Size DPI
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }
    }

    public partial class MstnElemDisplayParams
    {
        /// <summary>
        /// Returns the symbology through the ISymbology interface.
        /// </summary>
        public virtual extern ISymbology Symbology
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }
    }

    public partial class ButtonEvent
    {
        /// <summary>
        /// CoordSource, ButtonSource and KeyModifiers are read-only. ButtonSource is an int and
        /// KeyModifiers a uint.
        /// </summary>
        public virtual extern CoordSource CoordSource
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        public virtual extern int ButtonSource
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        public virtual extern uint KeyModifiers
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
        }

        /// <summary>
        /// Private and takes a raw pointer to a DPoint3d, so the caller has to have the point's
        /// address.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private unsafe extern void Init(DPoint3d* rawPoint);
    }

    public partial class MstnGraphicDrawer
    {
        /// <summary>
        /// Takes the handle as an untyped object.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void CopyHandleContent(object handle);
    }

    public partial class AnnotationGroupAliasMatch
    {
        /// <summary>
        /// Private, with no arguments and no result; AnnotationGroupFrameMargins has the same
        /// member.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern void ReleaseNative();
    }

    public partial class AnnotationGroupFrameMargins
    {
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern void ReleaseNative();
    }

    public abstract partial class ControlPoint
    {
        /// <summary>
        /// Private, with no arguments and no result.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern void CleanupImpl();
    }

    public partial class DetailingSymbolControlArrow
    {
        /// <summary>
        /// Wraps a native arrow of a detailing symbol shown in the viewport.
        /// </summary>
        internal unsafe DetailingSymbolControlArrow(Bentley.DgnPlatform.DetailingSymbolControlArrow* native, IViewport viewport) : base(viewport)
        {
            // The base constructor runs first with the viewport, and then the native arrow pointer
            // is stored.
            m_native = native;
        }

        /// <summary>
        /// Private, with no arguments and no result.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern void Cleanup();
    }

    public partial class MstnGraphicDrawer
    {
        /// <summary>
        /// GetTextWidth and GetTextHeight are static and each return a double for the model
        /// reference given.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern double GetTextWidth(Bentley.DgnPlatform.DgnModelRef* modelRef);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern double GetTextHeight(Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// An instance method returning a DPoint3d, unlike the static text-size reads above.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private unsafe extern DPoint3d GetGlobalOrigin();

        /// <summary>
        /// Each static Draw method takes its geometry, named in UORs, plus a model reference and
        /// returns a new descriptor pointer. That pointer is the type ElementHolder.Append takes.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern Bentley.DgnPlatform.MSElementDescr* DrawLineString(DPoint3d[] uorPoints, Bentley.DgnPlatform.DgnModelRef* modelRef);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern Bentley.DgnPlatform.MSElementDescr* DrawText(DPoint3d uorOrigin, DMatrix3d rotation, string text, Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// Takes the lines of text as a List of strings, where DrawText takes a single string.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern Bentley.DgnPlatform.MSElementDescr* DrawTextNode(DPoint3d uorOrigin, DMatrix3d rotation, List<string> text, Bentley.DgnPlatform.DgnModelRef* modelRef);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern Bentley.DgnPlatform.MSElementDescr* DrawLine(DPoint3d uorStart, DPoint3d uorEnd, Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// The filled flag here is an int rather than a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern Bentley.DgnPlatform.MSElementDescr* DrawShape(DPoint3d[] uorPoints, int filled, Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// Takes an origin, one radius and start and sweep angles, so it describes a circular arc.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private static unsafe extern Bentley.DgnPlatform.MSElementDescr* DrawArc(DPoint3d uorOrigin, double uorRadius, double startAngle, double sweepAngle, Bentley.DgnPlatform.DgnModelRef* modelRef);

        /// <summary>
        /// An instance method that takes a TextBlock pointer instead of a model reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private unsafe extern Bentley.DgnPlatform.MSElementDescr* DrawTextBlock(Bentley.DgnPlatform.TextBlock* textBlock);
    }

    public partial class ElementHolder
    {
        /// <summary>
        /// One Append takes a native descriptor pointer and the other a managed Element.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public unsafe extern void Append(Bentley.DgnPlatform.MSElementDescr* nextElement);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public extern void Append(Bentley.DgnPlatformNET.Elements.Element element);
    }

    public partial class Convert
    {
        /// <summary>
        /// Takes a native model pointer and returns the managed DgnModel for it.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static unsafe extern Bentley.DgnPlatformNET.DgnModel DgnModelToManaged(Bentley.DgnPlatform.DgnModel* native);
    }

    public partial class PointDefinitionConverter
    {
        /// <summary>
        /// Takes the element handle and two model references: the element's own model and the root.
        /// Module1.GetModelRef reads the first kind from a handle.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static unsafe extern DPoint3d Convert(Bentley.DgnPlatform.ElementHandle* elem, Bentley.DgnPlatform.DgnModelRef* modelRef, Bentley.DgnPlatform.DgnModelRef* rootModelRef);
    }

    internal unsafe partial class NativeInstanceHolder
    {
        /// <summary>
        /// Cleanup and Release are both private, with no arguments and no result.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern void Cleanup();

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern void Release();
    }

    internal partial class PointCloudManager
    {
        /// <summary>
        /// Static; takes the view index as an int and returns a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public static extern bool FenceFromView(int viewIndex);
    }

    public partial class ThreadHostAdopter
    {
        /// <summary>
        /// Private, with no arguments and no result.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        private extern void OnDispose();
    }

    public partial class MstnManipulatorUtils
    {
        /// <summary>
        /// Draws the sprite's box (its size around its hot spot, pixels turned into view units by the viewport's scale)
        /// as a filled shape at the location, as the view context draws a sprite for picking.
        /// </summary>
        public virtual void DrawSpriteOutline(IDrawGeom drawGeom, IViewport viewport, DPoint3d location, ISprite sprite)
        {
            // Traced example: a scale of 2, a hot spot of (8, 4) and a size of 16 by 16 give left
            // -4, bottom -2, right 4 and top 6 in view units. A Scale.X of zero gives infinite
            // corners rather than an exception.
            double scale = viewport.Scale.X;
            // The hot spot sits at the location, so the box runs left and down from it by the hot
            // spot. The int operands meet the double scale, so the division keeps fractions.
            double left = -sprite.HotSpot.X / scale;
            double bottom = -sprite.HotSpot.Y / scale;
            // The width and height are subtracted in int before dividing by the double scale.
            double right = (sprite.Size.Width - sprite.HotSpot.X) / scale;
            double top = (sprite.Size.Height - sprite.HotSpot.Y) / scale;
            // The corners go bottom-left, top-left, top-right, bottom-right, all at the location's
            // Z.
            DPoint3d[] corners = new DPoint3d[]
            {
                new DPoint3d(location.X + left, location.Y + bottom, location.Z),
                new DPoint3d(location.X + left, location.Y + top, location.Z),
                new DPoint3d(location.X + right, location.Y + top, location.Z),
                new DPoint3d(location.X + right, location.Y + bottom, location.Z),
            };
            // Always drawn filled as a 3d shape.
            drawGeom.DrawShape3d(corners, true);
        }

        /// <summary>
        /// Takes an enable flag, an axis-lock flag and an origin.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void SetupForAccuDraw(bool enable, bool lockAxes, DPoint3d origin);

        /// <summary>
        /// Takes a location and a button event and returns a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern bool IsInProximity(DPoint3d location, IButtonEvent ev);

        /// <summary>
        /// Takes a QvElem and a button event and returns a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern bool DoQvElemHitTest(QvElem element, IButtonEvent ev);
    }
}
