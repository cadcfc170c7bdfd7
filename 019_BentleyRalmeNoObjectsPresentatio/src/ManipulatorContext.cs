using System;
using Bentley.RalmeNo.Graphics;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Objects.Presentation
{
    /// <summary>
    /// Settings and info which will be passed to manipulators for drawing.
    /// </summary>
    public class ManipulatorContext: IManipulatorContext
    {
        /// <summary>
        /// Default minimal size for styles.
        /// </summary>
        private const double PIXELSIZE_FOR_MANIPULATOR = 50;
        private IViewport m_viewport;
        private double m_minPixelSize;
        private double m_minPixelSizePerpendicularManipulator;
        private IDrawGeom m_drawGeom;

        /// <summary>
        /// Purpose of drawing.
        /// </summary>
        public ManipulatorDrawPurpose DrawPurpose
            {
            get;
            private set;
            }

        /// <summary>
        /// Access to utils component.
        /// </summary>
        public IManipulatorUtils Utils
            {
            get;
            private set;
            }

        /// <summary>
        /// utils and viewport are required; drawGeom may be null and is then taken from the
        /// viewport on first use.
        /// </summary>
        public ManipulatorContext(ManipulatorDrawPurpose drawPurpose, IManipulatorUtils utils, IViewport viewport, IDrawGeom drawGeom = null, double minPixelSize = PIXELSIZE_FOR_MANIPULATOR)
            {
            if (utils == null)
                {
                throw new ArgumentNullException("utils");
                }
            if (viewport == null)
                {
                throw new ArgumentNullException("viewport");
                }

            DrawPurpose = drawPurpose;
            Utils = utils;
            m_drawGeom = drawGeom;
            m_viewport = viewport;
            m_minPixelSize = minPixelSize;
            // Perpendicular manipulators need only half the size; with the default 50 this is 25
            // pixels.
            m_minPixelSizePerpendicularManipulator = m_minPixelSize / 2.0;
            }

        /// <summary>
        /// Get <see cref="IDrawGeom"/> instance to draw to.
        /// </summary>
        public IDrawGeom DrawGeom
            {
             get 
                {
                // Taken from the viewport once and then cached, so setting Viewport later does not
                // change an already resolved DrawGeom.
                if (m_drawGeom == null)
                    {
                    m_drawGeom = m_viewport.ViewDraw;
                    }

                     return m_drawGeom; 
                }
            }

        /// <summary>
        /// Get/Set <see cref="IViewport"/> object.
        /// </summary>
        public IViewport Viewport
            {
            get { return m_viewport; }
            set { m_viewport = value; }
            }

        /// <summary>
        /// Get range.
        /// </summary>
        public DRange3d Range
            {
            get { return m_viewport.ViewRange; }
            }

        /// <summary>
        /// Calculate given range size in pixels.
        /// </summary>
        /// <param name="range">Range to calculate size for.</param>
        /// <param name="pixelSize">Output: pixel size.</param>
        /// <returns>Returns false when range is outside view range.</returns>
        public bool GetPixelSizeInView(DRange3d range, out int pixelSize)
            {
            pixelSize = 0;
            // Only the part of the range inside the view counts; a range wholly outside gives an
            // empty intersection and a false result.
            DRange3d intersection = DRange3d.FromIntersection(m_viewport.ViewRange, range);
            bool ret = !intersection.IsEmpty();
            DPoint3d scale = m_viewport.Scale;
            if (ret)
                {
                // Only X and Y are scaled to pixels; Z is kept, and MagnitudeXY below ignores it
                // anyway.
                intersection.Low = new DPoint3d(intersection.Low.X * scale.X, intersection.Low.Y * scale.Y, intersection.Low.Z);
                intersection.High = new DPoint3d(intersection.High.X * scale.X, intersection.High.Y * scale.Y, intersection.High.Z);
                // Pixel size is the XY diagonal of the scaled intersection, e.g. 30 by 40 pixels
                // gives 50.
                pixelSize = Convert.ToInt32(intersection.DiagonalVector.MagnitudeXY);
                }
            return ret;
            }

        /// <summary>
        /// Merge range 2d only into a larger range.
        /// </summary>
        /// <param name="target">Resultant target range. Will be modified.</param>
        /// <param name="add">Range to add to target.</param>
        /// <returns>Returns resultant range.</returns>
        public DRange3d MergeRange(DRange3d target, DRange3d add)
            {
            // Only X and Y are merged. Each new DPoint3d is built from X and Y alone, so target's
            // Z is not carried over.
            if (add.High.X > target.High.X)
                target.High = new DPoint3d(add.High.X, target.High.Y);
            if (add.High.Y > target.High.Y)
                target.High = new DPoint3d(target.High.X, add.High.Y);
            if (add.Low.X < target.Low.X)
                target.Low = new DPoint3d(add.Low.X, target.Low.Y);
            if (add.Low.Y < target.Low.Y)
                target.Low = new DPoint3d(target.Low.X, add.Low.Y);
            return target;
            }

        /// <summary>
        /// Check if given range is visible on screen.
        /// </summary>
        /// <param name="range">Range to check.</param>
        /// <returns>True when it is visible.</returns>
        public bool IsRangeValid(DRange3d range)
            {
            int pixelSize = 0;
            // Visible means the range meets the view and its on-screen diagonal is at least the
            // minimum pixel size.
            return GetPixelSizeInView(range, out pixelSize) && pixelSize >= m_minPixelSize;
            }

        /// <summary>
        /// Check if given range is visible on screen.
        /// </summary>
        /// <param name="range">Range to check.</param>
        /// <returns>True when it is visible.</returns>
        public bool IsRangeValidForPerpendicularManipulator(DRange3d range)
            {
            int pixelSize = 0;
            // Same test as IsRangeValid, but against the halved threshold used for perpendicular
            // manipulators.
            return GetPixelSizeInView(range, out pixelSize) && pixelSize >= m_minPixelSizePerpendicularManipulator;
            }


        /// <summary>
        /// Draw sprite manipulator.
        /// </summary>
        /// <param name="location">The location of the sprite.</param>
        /// <param name="state">Select State.</param>
        /// <param name="manipulatorSprite">The user selected sprite or class.</param>
        public void DrawSpriteControl(DPoint3d location, ManipulatorControlsSelectState state, ManipulatorSprite manipulatorSprite)
            {
            DrawSpriteControl(location, Utils.GetSprite(state, manipulatorSprite));
            }

        /// <summary>
        /// Draw sprite manipulator.
        /// </summary>
        /// <param name="location">The location of the sprite.</param>
        /// <param name="sprite">The user sprite.</param>
        public void DrawSpriteControl(DPoint3d location, ISprite sprite)
            {
            if (sprite == null)
                {
                throw new ArgumentNullException("sprite");
                }
            // A snap pass draws only the sprite's outline through DrawGeom; other passes draw the
            // sprite itself straight to the viewport.
            if (DrawPurpose == ManipulatorDrawPurpose.ForSnap)
                {
                Utils.DrawSpriteOutline(DrawGeom, Viewport, location, sprite);
                }
            else
                {
                Viewport.ViewDraw.DrawSprite(sprite, location, 0);
                }
            }
        }
}
