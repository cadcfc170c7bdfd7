/*
 * Puts a native view context, and optionally an element handle, behind the managed IViewContext
 * drawing interface. The ViewDraw and DrawGeom wrappers are created on first use. At creation the
 * object also re-registers for finalization, which the constructor had turned off. Transforms
 * pushed through ITransformHandler are counted, and cleanup pops any still outstanding before it
 * disposes the viewport, draw-geom and view-draw wrappers. DrawSprite picks the first sprite small
 * enough for the view scale. It draws the sprite's image for most draw purposes and an outline
 * rectangle for picking and range calculation. Native calls are followed by GC.KeepAlive(this).
 */
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.Dgn
{
    public partial class MstnViewContext : IViewContext, ITransformHandler, IDisposable
    {
        protected unsafe Bentley.DgnPlatform.ElementHandle* m_elem;
        private unsafe Bentley.DgnPlatform.ViewContext* m_native;
        private IViewport m_viewport;
        private IViewDraw m_viewDraw;
        private MstnDrawGeom m_drawGeom;
        /// <summary>
        /// Number of pushes made through ITransformHandler.PushTransform that have not been popped
        /// yet; CleanupImpl pops until it reaches zero.
        /// </summary>
        private int m_popTransformCount;

        /// <summary>
        /// Stores the native pointer without owning it. Finalization is turned off until a child
        /// wrapper is created.
        /// </summary>
        public unsafe MstnViewContext(Bentley.DgnPlatform.ViewContext* viewContext)
        {
            this.m_native = viewContext;
            this.m_popTransformCount = 0;
            GC.SuppressFinalize(this);
        }

        public unsafe MstnViewContext(Bentley.DgnPlatform.ElementHandle* elem, Bentley.DgnPlatform.ViewContext* viewContext) : this(viewContext)
        {
            // If storing the element handle does not complete, the partly built object is disposed
            // before the exception leaves.
            bool constructed = false;
            try
            {
                this.m_elem = elem;
                constructed = true;
            }
            finally
            {
                if (!constructed)
                {
                    ((IDisposable)this).Dispose();
                }
            }
        }

        /// <summary>
        /// Runs the full disposing path and then turns off finalization.
        /// </summary>
        private void Cleanup()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Pops outstanding transforms first, while the native context is still in use, then
        /// disposes each child wrapper that implements IDisposable. Each field is set to null
        /// afterwards, so a second call does nothing. For example, after two pushes the count is 2,
        /// so PopTransform runs twice.
        /// </summary>
        private void CleanupImpl()
        {
            if (this.m_popTransformCount != 0)
            {
                do
                {
                    ((ITransformHandler)this).PopTransform();
                }
                while (this.m_popTransformCount != 0);
            }
            IDisposable disposable;
            IViewport viewport = this.m_viewport;
            if (viewport != null)
            {
                disposable = viewport as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
                this.m_viewport = null;
            }
            MstnDrawGeom drawGeom = this.m_drawGeom;
            if (drawGeom != null)
            {
                disposable = drawGeom as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
                this.m_drawGeom = null;
            }
            IViewDraw viewDraw = this.m_viewDraw;
            if (viewDraw != null)
            {
                disposable = viewDraw as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
                this.m_viewDraw = null;
            }
        }

        unsafe void ITransformHandler.PushTransform(Transform* trfs)
        {
            this.m_native->PushTransform(trfs);
            // The count is raised only after the native push returns, so a push that throws is not
            // counted.
            this.m_popTransformCount = this.m_popTransformCount + 1;
            GC.KeepAlive(this);
        }

        unsafe void ITransformHandler.PopTransform()
        {
            // A pop with no counted pushes does nothing, so this never pops more than was pushed
            // through this interface.
            if (this.m_popTransformCount > 0)
            {
                this.m_native->PopTransformClip();
                this.m_popTransformCount = this.m_popTransformCount - 1;
            }
            GC.KeepAlive(this);
        }

        public virtual unsafe IViewDraw ViewDraw
        {
            get
            {
                if (this.m_viewDraw == null)
                {
                    // Created once and reused; the wrapper is given both the native context and
                    // this object.
                    this.m_viewDraw = new MstnViewDraw(this.m_native, this);
                    // The two calls together re-enable the finalization that the constructor
                    // suppressed, so the object can be finalized once it owns a child wrapper.
                    GC.SuppressFinalize(this);
                    GC.ReRegisterForFinalize(this);
                }
                return this.m_viewDraw;
            }
        }

        public virtual unsafe IDrawGeom DrawGeom
        {
            get
            {
                if (this.m_drawGeom == null)
                {
                    this.m_drawGeom = new MstnDrawGeom(this.m_native, this);
                    GC.SuppressFinalize(this);
                    GC.ReRegisterForFinalize(this);
                }
                return this.m_drawGeom;
            }
        }

        public virtual unsafe DrawPurpose DrawPurpose
        {
            get
            {
                // The native purpose value is carried through an int and cast to the managed
                // DrawPurpose enum.
                int drawPurpose = (int)this.m_native->GetDrawPurpose();
                GC.KeepAlive(this);
                return (DrawPurpose)drawPurpose;
            }
        }

        public unsafe Bentley.DgnPlatform.ViewContext* NativeViewContext
        {
            get
            {
                return this.m_native;
            }
        }

        /// <summary>
        /// Outside range calculation, the loop takes the first sprite whose pixel width divided by
        /// the viewport X scale is below maxSize. For example, a 32-pixel sprite at scale 4 spans 8
        /// units, so it is chosen for a maxSize of 10 and skipped for 5. If no sprite fits, or the
        /// array is empty, nothing is drawn. Range calculation instead uses the first sprite and a
        /// scale of maxSize on each axis.
        /// </summary>
        public virtual void DrawSprite(DPoint3d origin, double maxSize, ISprite[] sprite)
        {
			ISprite spriteToDraw = null;
			DPoint3d point = new DPoint3d(maxSize, maxSize, maxSize);
			if (this.DrawPurpose != DrawPurpose.RangeCalculation)
			{
				int i = 0;
				if (0 < sprite.Length)
				{
					while (i < sprite.Length)
					{
						spriteToDraw = sprite[i];
						Size size = spriteToDraw.Size;
						DPoint3d scale = this.Viewport.Scale;
						double pixelWidth = (double)size.Width;
						if (pixelWidth / scale.X < maxSize)
						{
							break;
						}
						i++;
					}
				}
				// Reaching the end of the array means no sprite fit within maxSize.
				if (i == sprite.Length)
				{
					return;
				}
				// From here on, point holds the viewport scale and is used to turn pixels into
				// view units.
				point = this.Viewport.Scale;
			}
			else
			{
				if (sprite.Length == 0)
				{
					return;
				}
				spriteToDraw = sprite[0];
			}
			// Purposes other than RangeCalculation and Pick draw the sprite image. Those two draw its
			// outline as a closed shape instead.
			if (this.DrawPurpose != DrawPurpose.Pick && this.DrawPurpose != DrawPurpose.RangeCalculation)
			{
				DPoint3d viewScale = this.Viewport.Scale;
				// On this path point was read from the same viewport scale, so the test passes
				// whenever that X scale is positive and reads the same value both times.
				if (viewScale.X > point.X * 0.5)
				{
					this.ViewDraw.DrawSprite(spriteToDraw, origin, 0);
				}
				return;
			}
			DPoint3d[] outline = new DPoint3d[4];
			// Builds the rectangle from minus the hot spot to size minus the hot spot, in pixels,
			// and divides every value by point.X. For example, a 16x16 sprite with hot spot (8,8)
			// at scale 2 gives corners 4 units either side of origin.
			double offsetX = -spriteToDraw.HotSpot.X;
			double offsetY = -spriteToDraw.HotSpot.Y;
			double width = (double)spriteToDraw.Size.Width + offsetX;
			double height = (double)spriteToDraw.Size.Height + offsetY;
			offsetX /= point.X;
			offsetY /= point.X;
			width /= point.X;
			height /= point.X;
			outline[0] = new DPoint3d(origin.X + offsetX, origin.Y + offsetY, origin.Z);
			outline[1] = new DPoint3d(origin.X + offsetX, origin.Y + height, origin.Z);
			outline[2] = new DPoint3d(origin.X + width, origin.Y + height, origin.Z);
			outline[3] = new DPoint3d(origin.X + width, origin.Y + offsetY, origin.Z);
			this.ViewDraw.DrawShape3d(outline, true);
		}

        public virtual void DrawSprite(DPoint3d origin, double maxSize, ISprite sprite)
        {
            // Wraps the single sprite in a one-element array so that it follows the same selection
            // rules.
            ISprite[] spriteArray = new ISprite[1];
            spriteArray[0] = sprite;
            this.DrawSprite(origin, maxSize, spriteArray);
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool GetUpdateRangeFromRange(DRange3d range, out DRange3d updateRange)
        {
            // Delegates to the three-argument overload, passing 1 as its last argument.
            return this.GetUpdateRangeFromRange(range, out updateRange, 1);
        }

        private unsafe Bentley.DgnPlatform.DgnModelRef* GetRootModel()
        {
            Bentley.DgnPlatform.DgnModelRef* modelRefPtr = this.m_native->GetRootModel();
            GC.KeepAlive(this);
            return modelRefPtr;
        }

        public virtual unsafe IElemDisplayParams CurrentDisplayParams
        {
            get
            {
                // A new wrapper is created on each read, around the native context's current
                // display parameters.
                MstnElemDisplayParams displayParams = new MstnElemDisplayParams(this.m_native->GetDisplayParamsCP());
                GC.KeepAlive(this);
                return displayParams;
            }
        }

        public virtual unsafe void CookDisplayParams()
        {
            this.m_native->CookDisplayParams();
            GC.KeepAlive(this);
        }

        public virtual unsafe ObjectHiliteState CurrentHiliteState
        {
            get
            {
                // The native hilite state is narrowed to a byte before it is cast to the managed
                // enum.
                byte hiliteState = (byte)this.m_native->GetCurrentHiliteState();
                GC.KeepAlive(this);
                return (ObjectHiliteState)hiliteState;
            }
        }

        public virtual unsafe bool IsViewIndependent
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool isViewIndependent = this.m_native->IsViewIndependent();
                GC.KeepAlive(this);
                return isViewIndependent;
            }
        }

        public virtual unsafe bool Is3dView
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool is3dView = this.m_native->Is3dView();
                GC.KeepAlive(this);
                return is3dView;
            }
        }

        public virtual unsafe bool IsCameraOn
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                bool isCameraOn = this.m_native->IsCameraOn();
                GC.KeepAlive(this);
                return isCameraOn;
            }
        }

        /// <summary>
        /// Pops the native transform directly and leaves the push count unchanged; only
        /// ITransformHandler.PopTransform keeps that count in step.
        /// </summary>
        public virtual unsafe void PopTransformClip()
        {
            this.m_native->PopTransformClip();
            GC.KeepAlive(this);
        }

        public virtual unsafe void SetLocatePriority(int priority)
        {
            this.m_native->SetLocatePriority(priority);
            GC.KeepAlive(this);
        }

        public virtual unsafe void SetNonSnappable([MarshalAs(UnmanagedType.U1)] bool unsnappable)
        {
            this.m_native->SetNonSnappable(unsnappable);
            GC.KeepAlive(this);
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose(bool disposing)
        {
            // The non-disposing branch also calls Dispose(true), so both paths run CleanupImpl.
            if (disposing)
            {
                this.CleanupImpl();
            }
            else
            {
                this.Dispose(true);
                GC.SuppressFinalize(this);
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
