// The drawing wrappers the viewport and view context hand out (MstnViewport.ViewDraw, MstnViewContext.ViewDraw/DrawGeom,
// MstnViewport.BeginCacheElement), declared by no file: each holds the native view it draws to; the drawing itself is the
// host's native drawing, declared without bodies (it cannot run here).
using System;
using System.Runtime.CompilerServices;
using System.Security;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Graphics;

namespace Bentley.RalmeNo.Dgn
{
    /// <summary>
    /// Draws geometry into a native view context.
    /// </summary>
    public unsafe partial class MstnDrawGeom : IDrawGeom
    {
        /// <summary>
        /// Set only by the public constructor. It stays null when the protected constructor is
        /// used, as in MstnViewDraw's viewport constructor and MstnCachedDraw.
        /// </summary>
        protected Bentley.DgnPlatform.ViewContext* m_native;
        /// <summary>
        /// Typed object so that it can hold an MstnViewContext (from this class's constructor) or
        /// an MstnViewport (from MstnViewDraw's viewport constructor).
        /// </summary>
        protected object m_owner;

        /// <summary>
        /// Only the two pointers are stored; nothing here owns or frees the view context.
        /// </summary>
        public MstnDrawGeom(Bentley.DgnPlatform.ViewContext* viewContext, MstnViewContext owner)
        {
            m_native = viewContext;
            m_owner = owner;
        }

        /// <summary>
        /// Leaves both fields at null so that subclasses can fill in their own native pointers
        /// instead.
        /// </summary>
        protected MstnDrawGeom()
        {
        }

        /// <summary>
        /// Each Draw method is native and virtual. The 3d forms take points as given, while the 2d
        /// forms add a zDepth.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawCurveVector(CurveVector curves, bool isFilled = false);

        /// <summary>
        /// Without arguments, isFilled is false and zDepth is 0.0.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawCurveVector2d(CurveVector curves, bool isFilled = false, double zDepth = 0.0);

        /// <summary>
        /// DrawLineString3d and DrawLineString2d take the points as an array, and the 2d form adds
        /// a zDepth.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawLineString3d(DPoint3d[] points);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawLineString2d(DPoint3d[] points, double zDepth);

        /// <summary>
        /// The filled flag has no default here. DrawSpriteOutline passes true.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawShape3d(DPoint3d[] points, bool filled);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawShape2d(DPoint3d[] points, bool filled, double zDepth);

        /// <summary>
        /// The ellipse comes with separate isEllipse and filled flags, and the 2d form adds a
        /// zDepth.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawArc3d(DEllipse3d ellipse, bool isEllipse, bool filled);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawArc2d(DEllipse3d ellipse, bool isEllipse, bool filled, double zDepth);

        /// <summary>
        /// DrawPointString3d and DrawPointString2d follow the same 3d/2d split as the line strings.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawPointString3d(DPoint3d[] points);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawPointString2d(DPoint3d[] points, double zDepth);

        /// <summary>
        /// Takes a text string, a solid primitive, a B-spline surface or a polyface mesh; only the
        /// polyface form has a filled flag.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawTextString(TextString text);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawSolidPrimitive(SolidPrimitive primitive);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawBSplineSurface(MSBsplineSurface BSplineSurface);

        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawPolyface(PolyfaceHeader meshData, bool filled);

        /// <summary>
        /// Takes no arguments and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void ClearOverrideMatSymb();
    }

    /// <summary>
    /// Draws into a native viewport or view context with the view's own symbology.
    /// </summary>
    public unsafe partial class MstnViewDraw : MstnDrawGeom, IViewDraw
    {
        /// <summary>
        /// Set only by the viewport constructor. After the view-context constructor it stays null
        /// while m_native is set, so whichever pointer is non-null shows which constructor built
        /// the object.
        /// </summary>
        private Bentley.DgnPlatform.Viewport* m_viewport;

        /// <summary>
        /// Calls the protected base constructor implicitly, so m_native stays null and only the
        /// viewport pointer and owner are kept.
        /// </summary>
        public MstnViewDraw(Bentley.DgnPlatform.Viewport* viewport, MstnViewport owner)
        {
            m_viewport = viewport;
            m_owner = owner;
        }

        /// <summary>
        /// Hands both values to the base constructor and leaves m_viewport null.
        /// </summary>
        public MstnViewDraw(Bentley.DgnPlatform.ViewContext* viewContext, MstnViewContext owner) : base(viewContext, owner)
        {
        }

        /// <summary>
        /// Line and fill take TransparentColor values, where MstnViewport.SetSymbologyIndexed takes
        /// color indices.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void SetSymbology(TransparentColor lineColor, TransparentColor fillColor, int lineWidth, uint linePattern);

        /// <summary>
        /// Takes a line color, an array of gradient colors, a gradient mode and an angle, plus the
        /// same width and pattern as SetSymbology.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void SetGradientFillSymbology(TransparentColor lineColor, TransparentColor[] colors, GradientMode mode, double angle, int lineWidth, uint linePattern);

        /// <summary>
        /// Draws the sprite at a location with an int transparency.
        /// MstnManipulatorUtils.DrawSpriteOutline draws the box around the same location.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawSprite(ISprite sprite, DPoint3d location, int transparency);

        /// <summary>
        /// Takes a QvElem of the kind MstnCachedDraw.EndCacheElement returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern void DrawQvElem3d(QvElem qvElem);

        /// <summary>
        /// A double that can be both read and set.
        /// </summary>
        public virtual extern double DefaultZOrder
        {
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            get;
            [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
            set;
        }
    }

    /// <summary>
    /// Draws into a native cached element of a viewport (BeginCacheElement … EndCacheElement).
    /// </summary>
    public unsafe partial class MstnCachedDraw : MstnDrawGeom, ICachedDraw
    {
        /// <summary>
        /// Both pointers come from the constructor, and m_native stays null because the base
        /// constructor used is the parameterless one.
        /// </summary>
        private Bentley.DgnPlatform.ICachedDraw* m_cachedDraw;
        private Bentley.DgnPlatform.Viewport* m_viewport;

        /// <summary>
        /// Stores the cached-draw and viewport pointers without taking ownership of either.
        /// </summary>
        public MstnCachedDraw(Bentley.DgnPlatform.ICachedDraw* cachedDraw, Bentley.DgnPlatform.Viewport* viewport)
        {
            m_cachedDraw = cachedDraw;
            m_viewport = viewport;
        }

        /// <summary>
        /// Returns a QvElem, the type that MstnViewDraw.DrawQvElem3d and
        /// MstnManipulatorUtils.DoQvElemHitTest take.
        /// </summary>
        [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig), SuppressUnmanagedCodeSecurity]
        public virtual extern QvElem EndCacheElement();
    }
}
