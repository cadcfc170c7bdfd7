using Bentley.RalmeNo.LinearGeometry;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// Linear element drawer.
    /// </summary>
    public class LinearElementDrawer
        {
        private IDrawGeom m_drawGeom;
        private IViewContext m_viewContext;
        /// <summary>
        /// Z value used when drawing non-profiled elements flat; profiled elements are drawn in 3d
        /// and ignore it.
        /// </summary>
        private double m_zDepth;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public LinearElementDrawer ()
            {
            m_zDepth = 0;
            }

        /// <summary>
        /// Constructor with ZDepth parameter.
        /// </summary>
        public LinearElementDrawer ( double zDepth )
            {
            m_zDepth = zDepth;
            }

        /// <summary>
        /// Gets or sets z depth.
        /// </summary>
        public double ZDepth
            {
            get
                {
                return m_zDepth;
                }

            set
                {
                m_zDepth = value;
                }
            }

        #region Public functions
        /// <summary>
        /// Draws the linear element.
        /// </summary>
        /// <param name="element">LinearElement instance.</param>
        /// <param name="drawGeom">DrawGeom output context</param>
        public void Draw ( LinearElement element, IDrawGeom drawGeom )
            {
            m_drawGeom = drawGeom;
            // The view context is cleared so nothing left over from an earlier context-based draw
            // is reused.
            m_viewContext = null;
            // The curve vector is disposed when drawing ends, so the draw calls must not keep it.
            using ( CurveVector cv = element.GetCurveVector () )
                {
                // if profiled
                if ( element.IsProfiledElement () )
                    {
                    m_drawGeom.DrawCurveVector ( cv, false );
                    }
                else
                    {
                    m_drawGeom.DrawCurveVector2d ( cv, false, m_zDepth );
                    }
                }
            }

        /// <summary>
        /// Draws the linear element for constraint detection.
        /// </summary>
        /// <param name="element">LinearElement instance.</param>
        /// <param name="drawGeom">DrawGeom, existing output context.</param>
        /// <param name="low">Low X.</param>
        /// <param name="high">High X.</param>
        public void DrawConstraint ( LinearElement element, IDrawGeom drawGeom, DPoint3d low, DPoint3d high )
            {
            m_drawGeom = drawGeom;
            m_viewContext = null;
            // Elements are clipped to the low-high range before drawing; the result is disposed
            // like the plain curve vector.
            using ( var cv = ConstraintElementConstructor.ConvertElementReadyForDraw ( element, low, high ) )
                {
                // if profiled
                if ( element.IsProfiledElement () )
                    {
                    m_drawGeom.DrawCurveVector ( cv, false );
                    }
                else
                    {
                    m_drawGeom.DrawCurveVector2d ( cv, false, m_zDepth );
                    }
                }
            }

        /// <summary>
        /// Draws the linear element.
        /// </summary>
        /// <param name="element">LinearElement instance.</param>
        /// <param name="viewContext">ViewContext, existing output context.</param>
        public void Draw ( LinearElement element, IViewContext viewContext )
            {
            m_drawGeom = viewContext.DrawGeom;
            m_viewContext = viewContext;
            using ( CurveVector cv = element.GetCurveVector () )
                {
                // if profiled
                if ( element.IsProfiledElement () )
                    {
                    // Styled drawing through the view context, unlike the DrawGeom overloads which
                    // draw the curve with no style.
                    m_viewContext.DrawStyledCurveVector3d ( cv );
                    }
                else
                    {
                    m_viewContext.DrawStyledCurveVector2d ( cv, m_zDepth );
                    }
                }
            }

        /// <summary>
        /// Draws the linear element for constraint detection.
        /// </summary>
        /// <param name="element">LinearElement instance.</param>
        /// <param name="viewContext">ViewContext, existing output context.</param>
        /// <param name="low">Low X.</param>
        /// <param name="high">High X.</param>
        public void DrawConstraint ( LinearElement element, IViewContext viewContext, DPoint3d low, DPoint3d high )
            {
            m_drawGeom = viewContext.DrawGeom;
            m_viewContext = viewContext;
            using ( var cv = ConstraintElementConstructor.ConvertElementReadyForDraw ( element, low, high ) )
                {
                // if profiled
                if ( element.IsProfiledElement () )
                    {
                    m_viewContext.DrawStyledCurveVector3d ( cv );
                    }
                else
                    {
                    m_viewContext.DrawStyledCurveVector2d ( cv, m_zDepth );
                    }
                }
            }
        #endregion
        }
    }
