/*
 * Wraps a native MicroStation viewport pointer so that managed drawing code can query view state,
 * set symbology, manage cached elements and push or pop display transforms. Four constructors
 * obtain the pointer from a view index, a managed viewport or a raw pointer, and none of them
 * takes ownership of the viewport itself. The only state this wrapper cleans up is the count of
 * transforms it has pushed. Finalization is switched on only while that count is above zero, so a
 * wrapper dropped with transforms still pushed pops them all. Most native calls are followed by
 * GC.KeepAlive(this), which keeps the wrapper from being finalized while the call is still
 * running.
 */
using System;
using System.Runtime.ExceptionServices;
using Bentley.DgnPlatform;
using Bentley.Cif.Dgn;
using Bentley.Cif;
using Bentley.RalmeNo.Geometry;

namespace Bentley.RalmeNo.Dgn
    {
    /// <remarks>
    /// All methods of this API<br/>
    /// Must be used in the main MicroStation thread.
    /// </remarks>
    public partial class MstnViewport : Graphics.IViewport, ITransformHandler, IDisposable
    {
    /// <summary>
    /// View number recorded at construction. ViewIndex does not read it and queries the native
    /// viewport each time instead.
    /// </summary>
    private int m_intendedIndex;
    unsafe private Viewport* m_mstnViewport;
    private Graphics.IViewDraw m_draw;
    private bool m_useActiveCoords;
    /// <summary>
    /// Number of transforms pushed through this wrapper and not yet popped. While it is above zero
    /// the object is registered for finalization.
    /// </summary>
    private int m_popTransformCount;
    /// <summary>
    /// Position client to specified view index for current active MSTN model.<br/>
    /// Extremely slow.  Call sparingly.
    /// </summary>
    /// <param name="viewIndex">0..7 where low number is the front most view.</param>
    unsafe public MstnViewport(int viewIndex)
        {
        Module1.ano();
        m_mstnViewport = (Viewport*) Module1.anp(Module1.ann(), viewIndex);
        m_useActiveCoords = false;
        m_intendedIndex = viewIndex;
        m_draw = null;
        m_popTransformCount = 0;
        // Finalization starts out suppressed. PushTransform turns it back on when the first
        // transform is pushed.
        GC.SuppressFinalize(this);
        GC.KeepAlive(this);
        }

    /// <summary>
    /// Takes the native pointer out of a managed viewport. The view number is read from that
    /// managed object rather than from the native side.
    /// </summary>
    unsafe public MstnViewport(DgnPlatformNET.Viewport mstnViewport)
        {
        m_mstnViewport = (Viewport*) mstnViewport.GetNativeP();
        m_useActiveCoords = false;
        m_intendedIndex = mstnViewport.ViewNumber;
        m_draw = null;
        m_popTransformCount = 0;
        GC.SuppressFinalize(this);
        }


    /// <summary>
    /// useActiveCoords ends up true only when it was requested and the two native results compared
    /// below differ. When they are equal the flag stays false.
    /// </summary>
    unsafe public MstnViewport(Viewport* mstnViewport, bool useActiveCoords)
        {
        m_mstnViewport = mstnViewport;
        if (useActiveCoords)
            {
            if ((IntPtr)Module1.anm(mstnViewport) == (IntPtr)Module1.ary(mstnViewport))
                {
                m_useActiveCoords = false;
                }
            else
                {
                m_useActiveCoords = true;
                }
            }
        else
            {
            m_useActiveCoords = false;
            }
        // Uses the same native call that the ViewIndex property uses.
        m_intendedIndex = Module1.ayo(mstnViewport);
        m_draw = null;
        m_popTransformCount = 0;
        GC.SuppressFinalize(this);
        GC.KeepAlive(this);
        }

    unsafe public MstnViewport(Viewport* mstnViewport)
        {
        m_mstnViewport = mstnViewport;
        m_useActiveCoords = false;
        m_intendedIndex = Module1.ayo(mstnViewport);
        m_draw = null;
        m_popTransformCount = 0;
        GC.SuppressFinalize(this);
        GC.KeepAlive(this);
        }

    /// <summary>
    /// Runs only while transforms are outstanding, because every other time finalization is
    /// suppressed.
    /// </summary>
    ~MstnViewport()
        {
        Dispose(false);
        }
    public void Dispose ()
        { 
        Dispose (true); 
#pragma warning disable CA1816
        GC.SuppressFinalize (this);
#pragma warning restore CA1816
        }

    /// <summary>
    /// The finalizer path, with disposing false, goes through the public Dispose. Both paths
    /// therefore reach Delete, and both end with finalization suppressed.
    /// </summary>
    [HandleProcessCorruptedStateExceptions]
    virtual protected void Dispose( bool disposing )
        {
        if (disposing)
            {
            Delete();
            }
        else
            {
            Dispose();
            }
        }

    /// <summary>
    /// Pops every transform still pushed. Each PopTransform lowers the count by one while it is
    /// above zero, so the loop ends once the count reaches zero.
    /// </summary>
    void Delete()
        {
        if (0 != m_popTransformCount)
            {
            while (0 != m_popTransformCount)
                {
                ((ITransformHandler)this).PopTransform();
                }
            }
        }
    
    /// <summary>
    /// On the first push the object is suppressed and then re-registered so that the finalizer is
    /// queued and can pop the transform if Dispose is never called. Later pushes only raise the
    /// count.
    /// </summary>
    unsafe void ITransformHandler.PushTransform(Transform* trfs)
        {
        Module1.arh(Module1.arv(m_mstnViewport), trfs, 0x0);
        if (0 == m_popTransformCount)
            {
            GC.SuppressFinalize(this);
            GC.ReRegisterForFinalize(this);
            }
        m_popTransformCount++;
        GC.KeepAlive(this);
        }
    /// <summary>
    /// Extra pops are ignored once the count is zero, so unbalanced calls never pop more than this
    /// wrapper pushed. When the last push is undone, finalization is suppressed again.
    /// </summary>
    unsafe void ITransformHandler.PopTransform()
        {
        if (m_popTransformCount > 0)
            {
            Module1.arg(Module1.arv(m_mstnViewport));
            if (0 == --m_popTransformCount)
                {
                GC.SuppressFinalize(this);
                }
            }
        GC.KeepAlive(this);
        }

    #region IViewport Members

    /// <summary>
    /// Created lazily on first access and then cached, so every caller shares one MstnViewDraw
    /// bound to this wrapper.
    /// </summary>
    virtual public unsafe Graphics.IViewDraw ViewDraw
        {
        get
            {
            if (m_draw == null)
                m_draw = new MstnViewDraw(m_mstnViewport, this);
            return m_draw;
            }
        }

    /// <summary>
    /// Read from the native viewport on every access rather than from m_intendedIndex.
    /// </summary>
    virtual public unsafe int ViewIndex
        {
        get
            {
            int ret = Module1.ayo(m_mstnViewport);
            GC.KeepAlive(this);
            return ret;
            }
        }

    virtual public unsafe bool Is3d
        {
        get
            {
            if (Module1.akd(Module1.anm(m_mstnViewport)))
                {
                GC.KeepAlive(this);
                return true;
                }
            GC.KeepAlive(this);
            return false;
            }
        }

    virtual public void SetNeedsRefresh()
        {
        unsafe
            {
            Module1.axu(m_mstnViewport);
            GC.KeepAlive(this);
            }
        }

    virtual public unsafe Graphics.TransparentColor BackgroundColor
        {
        get
            {
            // Uses the same native background value that SetHighlightSymbology contrasts against.
            Graphics.TransparentColor backgroundColor = Graphics.TransparentColor.FromTrgb(Module1.ayf(m_mstnViewport));
            GC.KeepAlive(this);
            return backgroundColor;
            }
        }

    virtual public unsafe Graphics.TransparentColor ContrastToBackgroundColor
        {
        get
            {
            Graphics.TransparentColor contrastColor = Graphics.TransparentColor.FromTrgb(Module1.axr(m_mstnViewport));
            GC.KeepAlive(this);
            return contrastColor;
            }
        }

    virtual public unsafe Graphics.TransparentColor AdjustColorForContrast(Graphics.TransparentColor thisColor, Graphics.TransparentColor againstColor)
        {
        // Both colors go to the native side as TRGB values, and the adjusted result is converted
        // back.
        Graphics.TransparentColor adjustedColor = Graphics.TransparentColor.FromTrgb(
            Module1.ayg(m_mstnViewport, thisColor.ToTrgb(), againstColor.ToTrgb()));
        GC.KeepAlive(this);
        return adjustedColor;
        }

    virtual public unsafe Graphics.TransparentColor GetMenuColor(int menuNumber)
        {
        Graphics.TransparentColor menuColor = Graphics.TransparentColor.FromTrgb(
            Module1.axq(m_mstnViewport, menuNumber));
        GC.KeepAlive(this);
        return menuColor;
        }

    /// <summary>
    /// Returns a new MstnViewOutput on every access; nothing is cached.
    /// </summary>
    virtual public unsafe Graphics.IViewOutput ViewOutput
        {
        get
            {
            MstnViewOutput viewOutput = new MstnViewOutput(Module1.arv(m_mstnViewport));
            GC.KeepAlive(this);
            return viewOutput;
            }
        }

    virtual public unsafe IntPtr Native
        {
        get
            {
            // No KeepAlive here. The caller must keep this wrapper alive for as long as it uses
            // the raw pointer.
            return new IntPtr(m_mstnViewport);
            }
        }

    virtual public void SetDefaultConstructionSymbology()
        {
        SetSymbologyIndexed(0,0,0, 2u);
        }

    /// <summary>
    /// Line and fill get the same state-dependent color. Any drawState not listed falls back to the
    /// Normal color.
    /// </summary>
    virtual public void SetManipulatorSymbology(Graphics.ManipulatorDrawState drawState, int lineWeightValue,
                                                uint lineCodeValue)
        {
        Graphics.TransparentColor lineFillColor;
        switch (drawState)
            {           
            case Graphics.ManipulatorDrawState.Normal:
                lineFillColor = MstnManipulatorUtils.Instance.NormalManipulatorColor;
                break;
            case Graphics.ManipulatorDrawState.Highlighted: 
                lineFillColor = MstnManipulatorUtils.Instance.SelectedManipulatorColor;
                break;
            case Graphics.ManipulatorDrawState.SelectedInPropertyPane:
                lineFillColor = MstnManipulatorUtils.Instance.SelectedInPropertyPaneManipulatorColor;
                break;
            case Graphics.ManipulatorDrawState.ReadOnly:
                lineFillColor = MstnManipulatorUtils.Instance.ReadOnlyManipulatorColor;
                break;          
            default:
                lineFillColor = MstnManipulatorUtils.Instance.NormalManipulatorColor;
                break;
            }        
        SetSymbology(lineFillColor, lineFillColor, lineWeightValue, lineCodeValue);               
        }

    virtual public unsafe void SetSymbology(Graphics.TransparentColor lineColor, Graphics.TransparentColor fillColor,
                                                int lineWeightValue, uint lineCodeValue)
        {
        // The line code is reinterpreted as a signed int, so 0xFFFFFFFF arrives as -1, the value
        // SetHighlightSymbology passes directly.
        Module1.ayl(m_mstnViewport, lineColor.ToTrgb(), fillColor.ToTrgb(), lineWeightValue, (int)lineCodeValue);
        GC.KeepAlive(this);
        }

    virtual public unsafe void SetHighlightSymbology()
        {
        uint trgb;
        // Takes a native color and adjusts it against the background color with the same call as
        // AdjustColorForContrast. The result is used for both line and fill at weight 2.
        uint colorInverseTrgb = Module1.ayh(m_mstnViewport);
        trgb = Module1.ayg(m_mstnViewport, colorInverseTrgb, Module1.ayf(m_mstnViewport));
        Module1.ayl(m_mstnViewport, trgb, trgb, 2, -1);
        GC.KeepAlive(this);
        }

    virtual public unsafe void SetExaggeration(double exaggeration)
        {
        Module1.axj(Module1.axk(m_mstnViewport), exaggeration);
        GC.KeepAlive(this);
        }

    virtual public unsafe Graphics.ViewRotationType ViewRotation
        {
        get
            {
            Graphics.ViewRotationType rotation = (Graphics.ViewRotationType)Module1.axn(m_mstnViewport);
            GC.KeepAlive(this);
            return rotation;
            }
        }

    /// <summary>
    /// Returns a MstnCachedDraw that wraps the native cached-draw object and this viewport's
    /// pointer. The result of the arv call is discarded.
    /// </summary>
    virtual public unsafe Graphics.ICachedDraw BeginCacheElement()
        {
        ICachedDraw* pCachedDraw = Module1.axi(m_mstnViewport);
        Module1.arv(m_mstnViewport);
        Module1.axh(pCachedDraw, true, Module1.axf(), Module1.axg(m_mstnViewport), 0);
        GC.KeepAlive(this);
        return new MstnCachedDraw(pCachedDraw, m_mstnViewport);
        }

    virtual public unsafe void DeleteCacheElement(Graphics.QvElem elem)
        {
        // Relies on the implicit conversion from QvElem to IntPtr. A null element skips the native
        // calls entirely.
        IntPtr ptr = elem;
        QvElem* pElem = (QvElem*)ptr.ToPointer();
        if (pElem != null)
            {
            Module1.arv(m_mstnViewport);
            Module1.axe(pElem);
            }
        GC.KeepAlive(this);
        }
    #endregion

    /// <summary>
    /// Unmanaged counterpart of Native, returning the same pointer without wrapping it in an
    /// IntPtr.
    /// </summary>
    unsafe public Viewport* NativeViewport
        {
        get { return m_mstnViewport; }
        }
    }
}
