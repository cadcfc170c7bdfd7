#pragma warning disable CA1028, SA1629 // Documentation should use same words as native SDK
#nullable disable

using System.Drawing;
using System.Drawing.Text;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// An interface to support drawing of polyface geometry.
    /// </summary>
    public interface IDrawGeom
        {
        #region CurveVectors
        /// <summary>
        /// Draws the specified CurveVector.
        /// </summary>
        /// <param name="curves">The curves.</param>
        /// <param name="isFilled">if set to <c>true</c>, the area between curves should be considered "inside".</param>
        void DrawCurveVector(CurveVector curves, bool isFilled = false);

        /// <summary>
        /// Draws the specified curves in 2D, with the specified z-depth.
        /// </summary>
        /// <param name="curves">The CurveVector.</param>
        /// <param name="isFilled">if set to <c>true</c>, the area between curves should be considered "inside".</param>
        /// <param name="zDepth">The z depth.</param>
        void DrawCurveVector2d(CurveVector curves, bool isFilled = false, double zDepth = 0.0);
        #endregion

        #region LineString/Shape
        /// <summary>
        /// Draws the specified points as a line-string.
        /// </summary>
        /// <param name="points">The points.</param>
        void DrawLineString3d(DPoint3d[] points);

        /// <summary>
        /// Draws 2d line-string at the specified z-value.
        /// </summary>
        /// <param name="points">The points.</param>
        /// <param name="zDepth">The z depth.</param>
        void DrawLineString2d(DPoint3d[] points, double zDepth);

        /// <summary>
        /// Draws the given points as a shape.
        /// </summary>
        /// <param name="points">The points.</param>
        /// <param name="filled">Whether the shape should be filled.</param>
        void DrawShape3d(DPoint3d[] points, bool filled);

        /// <summary>
        /// Draws the given points as a shape in 2d.
        /// </summary>
        /// <param name="points">The points.</param>
        /// <param name="filled">Whether the shape should be filled.</param>
        /// <param name="zDepth">The z depth.</param>
        void DrawShape2d(DPoint3d[] points, bool filled, double zDepth);
        #endregion

        #region Arc
        /// <summary>
        /// Draws the specified arc.
        /// </summary>
        /// <param name="ellipse">The ellipse.</param>
        /// <param name="isEllipse">if set to <c>true</c>, draw an ellipse instead of an arc.</param>
        /// <param name="filled">if set to <c>true</c>, draw a filled arc.</param>
        void DrawArc3d(DEllipse3d ellipse, bool isEllipse, bool filled);

        /// <summary>
        /// Draws the specified arc in 2d.
        /// </summary>
        /// <param name="ellipse">The ellipse.</param>
        /// <param name="isEllipse">if set to <c>true</c> [is ellipse].</param>
        /// <param name="filled">if set to <c>true</c> [filled].</param>
        /// <param name="zDepth">The z depth.</param>
        void DrawArc2d(DEllipse3d ellipse, bool isEllipse, bool filled, double zDepth);
        #endregion

        #region PointString
        /// <summary>
        /// Draws the specified point strings, using the current graphics symbology.
        /// </summary>
        /// <param name="points">The points.</param>
        void DrawPointString3d(DPoint3d[] points);

        /// <summary>
        /// Draws a 2d PointString.
        /// </summary>
        /// <param name="points">The points.</param>
        /// <param name="zDepth">The z depth.</param>
        void DrawPointString2d(DPoint3d[] points, double zDepth);
        #endregion

        #region Geometry
        /// <summary>
        /// Draws a TextString.
        /// </summary>
        /// <param name="text">The text.</param>
        void DrawTextString(TextString text);

        /// <summary>
        /// Draws a solid primitive.
        /// </summary>
        /// <param name="primitive">The primitive.</param>
        void DrawSolidPrimitive(SolidPrimitive primitive);

        /// <summary>
        /// Draws the specified <see cref="MSBsplineSurface"/>.
        /// </summary>
        /// <param name="BSplineSurface">The surface.</param>
        void DrawBSplineSurface(MSBsplineSurface BSplineSurface);
        #endregion

        #region Polyface
        /// <summary>
        /// Draws the specified <see cref="PolyfaceHeader"/>.
        /// </summary>
        /// <param name="meshData">The mesh data.</param>
        /// <param name="filled">if set to <c>true</c>, draw the polyface as a filled mesh; otherwise, draw as lines</param>
        void DrawPolyface(PolyfaceHeader meshData, bool filled);
        #endregion
        /// <summary>
        /// Clears material and symbology overrides.
        /// </summary>
        void ClearOverrideMatSymb();
        }

    /// <summary>
    /// An interface which can be cached for faster drawing
    /// </summary>
    public interface ICachedDraw : IDrawGeom
        {
        /// <summary>
        /// Ends the current cached drawing and stuffs it into an element.
        /// </summary>
        /// <returns>The cached element.</returns>
        QvElem EndCacheElement();
        }
    /// <summary>
    /// An interface to access context information to the viewport
    /// </summary>
    public interface IViewContext
        {
        /// <summary>
        /// Get the <see cref="DrawPurpose"/> for the current context
        /// </summary>
        DrawPurpose DrawPurpose { get; }

        /// <summary>
        /// Gets the <see cref="IViewport"/> associated with this context.
        /// </summary>
        IViewport Viewport { get; }

        /// <summary>
        /// Gets the interface to graphics
        /// </summary>
        IViewDraw ViewDraw { get; }

        /// <summary>
        /// Gets the geometry draw interface.
        /// </summary>
        IDrawGeom DrawGeom { get; }

        #region StyledCurves
        /// <summary>
        /// Draws a styled 2D line string at the specified z-depth.
        /// </summary>
        /// <param name="pts">The points.</param>
        /// <param name="zDepth">The z-depth.</param>
        void DrawStyledLineString2d(DPoint3d[] pts, double zDepth);

        /// <summary>
        /// Draws a styled 2D line string at the specified z-depth.
        /// </summary>
        /// <param name="pts">The points.</param>
        /// <param name="zDepth">The z-depth.</param>
        /// <param name="closed">If true, the start and end points are joined to form a closed element.</param>
        void DrawStyledLineString2d(DPoint3d[] pts, double zDepth, bool closed);

        /// <summary>
        /// Draws a styled 3D line string.
        /// </summary>
        /// <param name="pts">The points.</param>
        void DrawStyledLineString3d(DPoint3d[] pts);

        /// <summary>
        /// Draws a styled 3D line string.
        /// </summary>
        /// <param name="pts">The points.</param>
        /// <param name="closed">If true, the start and end points are joined to form a closed element.</param>
        void DrawStyledLineString3d(DPoint3d[] pts, bool closed);

        /// <summary>
        /// Method <c> DrawStyledArc2d </c> draws a styled 2d Arc/Ellipse
        /// </summary>
        /// <param name="origin">The origin point of the Arc's definition</param>
        /// <param name="orientation">The angle by which to rotate the Arc's axes</param>
        /// <param name="r0">The prinicipal radius of the Arc</param>
        /// <param name="r1">The secondary radius of the Arc. If r0 = r1, the Arc is a circular section</param>
        /// <param name="zDepth">Arc's z depth value</param>
        void DrawStyledArc2d(DPoint3d origin, double orientation, double r0, double r1, double zDepth);

        /// <summary>
        /// Method <c> DrawStyledArc2d </c> draws a styled 2d Arc/Ellipse from the start angle over the sweep.
        /// </summary>
        /// <param name="origin">The origin point of the Arc's definition</param>
        /// <param name="orientation">The angle by which to rotate the Arc's axes</param>
        /// <param name="r0">The prinicipal radius of the Arc</param>
        /// <param name="r1">The secondary radius of the Arc. If r0 = r1, the Arc is a circular section</param>
        /// <param name="start">Start angle</param>
        /// <param name="sweep">Sweep angle</param>
        /// <param name="zDepth">Arc's z depth value</param>
        void DrawStyledArc2d(DPoint3d origin, double orientation, double r0, double r1, double start, double sweep, double zDepth);

        /// <summary>
        /// Method <c> DrawStyledArc3d </c> draws a styled 3d Arc/Ellipse.
        /// </summary>
        /// <param name="origin">The origin point of the Arc's definition</param>
        /// <param name="r0">The prinicipal radius of the Arc</param>
        /// <param name="r1">The secondary radius of the Arc. If r0 = r1, the Arc is a circular section</param>
        /// <param name="start">Start angle</param>
        /// <param name="sweep">Sweep angle</param>
        void DrawStyledArc3d(DPoint3d origin, double r0, double r1, double start, double sweep);

        ///<summary>
        /// Draws a styled 3D arc in the given orientation
        ///</summary>
        ///<param name="origin">The origin point of the Arc's definition</param>
        ///<param name="quaternionMatrix">The orientation matrix to be applied to the Arc</param>
        ///<param name="r0">The prinicipal radius of the Arc</param>
        ///<param name="r1">The secondary radius of the Arc. If r0 = r1, the Arc is a circular section</param>
        ///<param name="start">Start angle</param>
        ///<param name="sweep">Sweep angle</param>
        void DrawStyledArc3d(DPoint3d origin, DMatrix3d quaternionMatrix, double r0, double r1, double start, double sweep);
        #endregion StyledCurves

        /// <summary>
        /// Draws a sprite with a maximum size at origin.
        /// </summary>
        /// <param name="origin">The origin.</param>
        /// <param name="maxSize">The maximum size.</param>
        /// <param name="sprite">The sprite.</param>
        void DrawSprite(DPoint3d origin, double maxSize, ISprite sprite);

        /// <summary>
        /// Draws an array of sprites with a maximum size at origin.
        /// </summary>
        /// <param name="origin">The origin.</param>
        /// <param name="maxSize">The maximum size.</param>
        /// <param name="sprites">The sprite array.</param>
        void DrawSprite(DPoint3d origin, double maxSize, ISprite[] sprites);

        #region StyledCurveVector
        /// <summary>
        /// Draws a styled curveVector in a 2D view at the zDepth specified.
        /// </summary>
        /// <param name="curve">The curveVector to be drawn</param>
        /// <param name="zDepth">The z-depth at which the curve shall be drawn.</param>
        void DrawStyledCurveVector2d(CurveVector curve, double zDepth);

        /// <summary>
        /// Draws a styled curveVector in a 3D view.
        /// </summary>
        /// <param name="curve">The curveVector to be drawn</param>
        void DrawStyledCurveVector3d(CurveVector curve);
        #endregion StyledCurveVector

       /// <summary>
        /// Gets the area of the view that is invalidated when redrawing the specified range.
        /// </summary>
        /// <param name="range">The range to redraw.</param>
        /// <param name="updateRange">The returned visible range that would need to be updated in this viewport.</param>
        /// <returns>
        /// true if the range is visible in this viewport; otherwise, false.
        /// </returns>
        bool GetUpdateRangeFromRange(DRange3d range, out DRange3d updateRange);

        /// <summary>
        /// Gets the area of the view that is invalidated when redrawing the specified range.
        /// </summary>
        /// <param name="range">The range to redraw.</param>
        /// <param name="updateRange">The returned visible range that would need to be updated in this viewport.</param>
        /// <param name="pixelExpansion">The number of pixels to expand the final visible range.</param>
        /// <returns>
        /// true if the range is visible in this viewport; otherwise, false.
        /// </returns>
        bool GetUpdateRangeFromRange(DRange3d range, out DRange3d updateRange, int pixelExpansion);


        /// <summary>
        /// Sets a complex type for the graphic elements.
        /// </summary>
        /// <param name="type">The complex type.</param>
        void SetComplexSymbology(ComplexType type);

        /// <summary>
        /// Gets the current display parameters.
        /// </summary>
        IElemDisplayParams CurrentDisplayParams { get; }

        /// <summary>
        /// Modify the current display parameters into a canonical form.
        /// </summary>
        void CookDisplayParams();

        /// <summary>
        /// Gets the hilite state.
        /// </summary>
        ObjectHiliteState CurrentHiliteState { get; }

        /// <summary>
        /// Gets whether the current graphics are view independent.
        /// </summary>
        bool IsViewIndependent { get; }

        /// <summary>
        /// Gets whether the current view is 3D
        /// </summary>
        bool Is3dView { get; }

        /// <summary>
        /// Gets whether the perspective camera is on.
        /// </summary>
        bool IsCameraOn { get; }

        /// <summary>
        /// Pushes the specified transform on top of any currently active transform.
        /// Call <see cref="PopTransformClip"/> when finished drawing.
        /// </summary>
        /// <param name="transform">The transform.</param>
        void PushTransform(DTransform3d transform);

        /// <summary>
        /// Pushes the specified origin as a view independent origin.
        /// Call <see cref="PopTransformClip"/> when finished drawing.
        /// </summary>
        /// <param name="origin">The origin.</param>
        void PushViewIndependentOrigin(DPoint3d origin);

        /// <summary>
        /// Restore any transformations or changes to the clipping volume to its state before the most recent call to
        /// either <see cref="PushViewIndependentOrigin"/> or <see cref="PushTransform"/>.
        /// </summary>
        void PopTransformClip();

        /// <summary>
        /// Sets the locate priority.
        /// </summary>
        /// <param name="priority">The locate priority.</param>
        void SetLocatePriority(int priority);

        /// <summary>
        /// Sets whether the geometry should not be snappable.
        /// Call <c>SetNonSnappable</c> with <c>false</c> to clear.
        /// </summary>
        /// <param name="unsnappable">if set to <c>true</c>, geometry is not snappable.</param>
        void SetNonSnappable(bool unsnappable);

        /// <summary>
        /// Gets the size of pixel at specified point.
        /// </summary>
        /// <param name="pt">The point.</param>
        /// <returns>
        /// Size of pixel.
        /// </returns>
        double GetPixelSizeAtPoint(DPoint3d pt);

        /// <summary>
        /// Current model associated with drawn graphics.
        /// </summary>
        object CurrentModel
            {
            // The model is returned as a plain object; callers must cast it to the model type they
            // expect.
            get;
            }
        }

    /// <summary>
    /// An interface to low-level view drawing
    /// </summary>
    public interface IViewDraw : IDrawGeom
        {
        /// <summary>
        /// Sets symbology to be used for subsequent drawing.
        /// </summary>
        /// <param name="lineColor">The line color.</param>
        /// <param name="fillColor">Color of the fill.</param>
        /// <param name="lineWidth">The line width in pixels.</param>
        /// <param name="linePattern">The line pattern.</param>
        void SetSymbology(TransparentColor lineColor, TransparentColor fillColor, int lineWidth, uint linePattern);

        /// <summary>
        /// Enables gradient fill for area polygons
        /// </summary>
        /// <param name="lineColor">Outline color.</param>
        /// <param name="colors">The gradient colors.</param>
        /// <param name="mode">The mode to be used for the gradient.</param>
        /// <param name="angle">The angle to be used for the gradient.</param>
        /// <param name="lineWidth">The line width in pixels.</param>
        /// <param name="linePattern">The line pattern.</param>
        void SetGradientFillSymbology(TransparentColor lineColor, TransparentColor[] colors, GradientMode mode, double angle,
            int lineWidth, uint linePattern);

        /// <summary>
        /// Draws a sprite at the specified location.
        /// </summary>
        /// <param name="sprite">The sprite.</param>
        /// <param name="location">The location.</param>
        /// <param name="transparency">The transparency.</param>
        void DrawSprite(ISprite sprite, DPoint3d location, int transparency);

        /// <summary>
        /// Draws a QvElem in 3D.
        /// </summary>
        /// <param name="qvElem">The Qv element.</param>
        void DrawQvElem3d(QvElem qvElem);

        /// <summary>
        /// Gets or sets the default z-order for decorations.
        /// </summary>
        double DefaultZOrder { get; set; }
        }
    }
