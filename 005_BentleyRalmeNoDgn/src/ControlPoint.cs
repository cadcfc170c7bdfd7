/*
 * Wraps a native point-drag control point for the managed manipulator code, and each subclass
 * supplies the native pointer through GetNativeControlPoint. The constructor allocates a 40-byte
 * native buffer and builds a units converter in it from the viewport's native view. The result is
 * stored in m_conv, and the buffer is freed if construction throws. InitControlState turns the
 * managed draw state into one of the native Normal or Hot control states. Both Dispose paths,
 * disposing or not, end in CleanupImpl.
 */
using Bentley.RalmeNo.Graphics;
using Bentley.GeometryNET;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;

namespace Bentley.RalmeNo.Dgn
{
    public abstract partial class ControlPoint : IDisposable
    {
        /// <summary>
        /// Converter built by the constructor; it stays null when the native allocation returns
        /// null.
        /// </summary>
        internal unsafe Bentley.Cif.Dgn.UnitsConverter* m_conv;

        internal abstract unsafe Bentley.DgnPlatform.PointDragManipulator.ControlPoint* GetNativeControlPoint();

        protected unsafe ControlPoint(IViewport inViewport)
        {
            Bentley.Cif.Dgn.UnitsConverter* converterPtr;
            converterPtr = (Bentley.Cif.Dgn.UnitsConverter*)0;
            // inViewport must be an MstnViewport: with any other type, or null, the as cast yields
            // null and reading NativeViewport throws before anything is allocated.
            Bentley.DgnPlatform.Viewport* pView = (inViewport as MstnViewport).NativeViewport;
            // The same byte count is passed to Malloc.deallocate in the finally block, so the two
            // sizes must stay equal.
            Bentley.Cif.Dgn.UnitsConverter* buffer = (Bentley.Cif.Dgn.UnitsConverter*)Malloc.allocate(40);
            bool constructed = false;
            try
            {
                Bentley.Cif.Dgn.UnitsConverter* converter;
                // When the allocation returns null, converter stays null and constructed is still
                // set, so nothing is freed and m_conv ends up null.
                if (buffer != null)
                {
                    converter = Bentley.Cif.Dgn.UnitsConverter.Construct(buffer, pView);
                    constructed = true;
                }
                else
                {
                    converter = (Bentley.Cif.Dgn.UnitsConverter*)0;
                    constructed = true;
                }
                converterPtr = converter;
            }
            finally
            {
                // constructed is set only after Construct returns, so the buffer is freed only when
                // Construct throws.
                if (!constructed)
                {
                    Malloc.deallocate((void*)buffer, 40);
                }
            }
            this.m_conv = converterPtr;
            // Keeps this object reachable until the native work in the constructor has finished.
            GC.KeepAlive(this);
        }
        private void Cleanup()
        {
            this.CleanupImpl();
        }

        public unsafe void InitControlState(ManipulatorDrawState state)
        {
            // Normal is the starting value, so any draw state the switch does not list also maps
            // to Normal.
            Bentley.DgnPlatform.PointDragManipulator.ControlState sprite = Bentley.DgnPlatform.PointDragManipulator.ControlState.Normal;
            switch (state)
            {
                case ManipulatorDrawState.NoDisplay:
                    sprite = Bentley.DgnPlatform.PointDragManipulator.ControlState.Normal;
                    break;
                // Highlight and Hot are the only draw states that select the native Hot state.
                case ManipulatorDrawState.Highlight:
                case ManipulatorDrawState.Hot:
                    sprite = Bentley.DgnPlatform.PointDragManipulator.ControlState.Hot;
                    break;
                case ManipulatorDrawState.Unselected:
                    sprite = Bentley.DgnPlatform.PointDragManipulator.ControlState.Normal;
                    break;
                case ManipulatorDrawState.Invalid:
                    sprite = Bentley.DgnPlatform.PointDragManipulator.ControlState.Normal;
                    break;
                case ManipulatorDrawState.Inactive:
                    sprite = Bentley.DgnPlatform.PointDragManipulator.ControlState.Normal;
                    break;
            }
            // Relies on the subclass returning a valid native control point; the switch above only
            // picks the state to set on it.
            this.GetNativeControlPoint()->SetControlState(sprite);
            GC.KeepAlive(this);
        }

        /// <summary>
        /// Release the current object
        /// </summary>
        /// <param name="disposing">
        /// Flag to indicate if this object is disposing `(true) or finalizing (false).
        /// </param>
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
            // Both branches call CleanupImpl, so explicit disposal and finalization release
            // resources the same way.
            if (disposing)
            {
                this.CleanupImpl();
            }
            else
            {
                this.CleanupImpl();
            }
        }

        /// <summary>
        /// Release the current object
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            // Asks the runtime not to finalize this object once it has been disposed explicitly.
            GC.SuppressFinalize(this);
        }
    }
}
