using System;
using System.Runtime.InteropServices;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Graphics;
using Point = System.Drawing.Point;


namespace Bentley.RalmeNo.Dgn
{
    public partial class ButtonEvent : IButtonEvent, IDisposable
    {
        #region Constructor

        /// <summary>
        /// This constructor should not be used.
        /// </summary>
        protected ButtonEvent ()
            {
            // No viewport wrappers exist yet, so there is nothing for finalization to release.
            GC.SuppressFinalize (this);
            
            m_mbe = null;
            }

        #endregion
        
        /// <summary>
        /// Finalization is requested only while at least one viewport wrapper exists. When neither
        /// wrapper has been created, there is nothing to release, so the object stays off the
        /// finalization queue.
        /// </summary>
        private void CheckForFinalize ()
            {
            GC.SuppressFinalize (this);
            
            if (null != m_viewport || null != m_cursorViewport)
                GC.ReRegisterForFinalize (this);
            }

        #region Non-public methods

        private unsafe void Init (Bentley.GeometryNET.DPoint3d* rawPoint, int viewIndex)
            {
            m_isAltKey = m_isShiftKey = m_isControlKey = false;
            // Native state is initialized before the viewport is looked up by view index in the
            // active model.
            NativeMethods.Init ();
            m_mstnViewport = NativeMethods.GetViewport (NativeMethods.GetActiveDgnModel(), viewIndex);
            
            Init (rawPoint);

            // Keeps this object reachable until the native calls above have finished, so it cannot
            // be finalized while its native viewport pointer is still in use.
            GC.KeepAlive (this);
            }
        

        void Cleanup ()
            {
            ReleaseResources ();
            }


        void ReleaseResources ()
            {
            if (null != m_mbe)
                m_mbe = null;

            if (null != m_viewport)
                {
                // A wrapper is disposed only if it implements IDisposable; otherwise it is left as
                // it is.
                IDisposable disposableViewport = m_viewport as IDisposable;

                if (null != disposableViewport)
                    disposableViewport.Dispose ();
                }
            if (null != m_cursorViewport)
                {
                IDisposable disposableViewport = m_cursorViewport as IDisposable;

                if (null != disposableViewport)
                    {
                    disposableViewport.Dispose ();
                    }
                }
            }

        #endregion Non-public methods


        #region Protected members

        protected DPoint3d  m_point;
        protected DPoint3d  m_realPoint;
        protected Point     m_screenPoint;
        protected unsafe Bentley.DgnPlatform.Viewport* m_mstnViewport;
        protected IViewport m_viewport;
        protected bool      m_isShiftKey;
        protected bool      m_isControlKey;
        protected bool      m_isAltKey;

        protected unsafe Bentley.DgnPlatform.Viewport* m_mstnCursorViewport;
        protected IViewport m_cursorViewport;
        protected DPoint3d m_cursorPoint;

        protected bool      m_useActiveCoords; // If true, override all use of "graphics context's viewport" with model of current active viewport instead.

        #endregion Protected members

        private byte[] m_mbe;

        #region Public properties

        /// <summary>
        /// This is the point the user clicked, where the points are,
        /// and are snapped, to if snapping occurred.
        /// </summary>
        public virtual DPoint3d Point { get { return m_point; } }

        /// <summary>
        /// This is the point the user clicked, __REGARDLESS__ of snapping,
        /// which can be considered not being within the "hotspot" of
        /// something.
        /// </summary>
        public virtual DPoint3d RealPoint { get { return m_realPoint; } }

        public virtual DPoint3d CursorPoint { get { return m_cursorPoint;} }

        /// <summary>
        /// The point, in view coordinates, where the user clicked.
        /// </summary>
        public virtual Point ScreenPoint { get { return m_screenPoint; } }

        /// <summary>
        /// The viewport into which the user clicked.
        /// </summary>
        public virtual unsafe IViewport Viewport
            {
            get
                {
                if (null == m_viewport)
                    {
                    // The wrapper is created only on first access. Finalization is then requested
                    // so the new wrapper gets released.
                    m_viewport = new MstnViewport (m_mstnViewport, m_useActiveCoords);
                    CheckForFinalize ();
                    }
                return m_viewport;
                }
            }

        public virtual unsafe IViewport CursorViewport
            {
            get
                {
                // Returns null when there is no native cursor viewport. No wrapper is created in
                // that case.
                if (null == m_cursorViewport && null != m_mstnCursorViewport)
                    {
                    m_cursorViewport = new MstnViewport (m_mstnCursorViewport, m_useActiveCoords);
                    CheckForFinalize ();
                    }
                return m_cursorViewport;
                }
            }

        /// <summary>
        /// Whether the user was holding the shift key down when the event occured.
        /// </summary>
        public virtual bool IsShiftKey 
            {
            // The value is marshalled as a one-byte boolean.
            [return: MarshalAs(UnmanagedType.U1)] 
            get { return m_isShiftKey; }
            }

        /// <summary>
        /// Whether the user was holding the control key down when the event occured.
        /// </summary>
        public virtual bool IsControlKey
            {
            [return: MarshalAs(UnmanagedType.U1)] 
            get { return m_isControlKey; }
            }
        /// <summary>
        /// Whether the user was holding the alt key down when the event occured.
        /// </summary>
        public virtual bool IsAltKey 
            {
            [return: MarshalAs(UnmanagedType.U1)] 
            get { return m_isAltKey; }
            }
        #endregion Public properties


        #region Internal methods
        
        /// <summary>
        /// Returns null after resources have been released, or when the object was built by the
        /// protected constructor.
        /// </summary>
        internal byte[] GetMstnButtonEventArray()
            {
            return m_mbe;
            }
        
        #endregion Internal methods


        #region IDisposable members

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected 
        virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing)
            {
            // The same release runs whatever the value of disposing.
            ReleaseResources ();
            return;
            }


        public void Dispose ()
            {
            Dispose (true);

            // After explicit disposal, the finalizer no longer needs to run.
            GC.SuppressFinalize (this);
            }


        #endregion IDisposable members
        }
    }
