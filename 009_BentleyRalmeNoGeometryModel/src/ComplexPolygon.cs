using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Geometry;
using Helper = Bentley.RalmeNo.Geometry.Helper;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Represents the projection of multiple linear element on the X-Y Plane (Z = 0) 
    /// </summary>
    public sealed class ComplexPolygon : GeometricEntity
    {
        #region Construction

        /// <summary>
        /// Holds the LinearEntity2d objects built from the input elements, in input order; Update
        /// relies on that order to reuse entries by index.
        /// </summary>
        IList m_linearEntityList = new ArrayList();

        /// <summary>
        /// Constructor for custom instantiation mechanism used by object holder
        /// </summary>
        private ComplexPolygon()
            : base(false)
        {
        }

        private ComplexPolygon(bool assignNewSyncId)
            : base(assignNewSyncId)
        {
        }

        internal static ComplexPolygon Create()
        {
            return new ComplexPolygon();
        }

        internal ComplexPolygon(TwoDSpace geometricSpace, IEnumerable<LinearElement> linearElements)
            : base(true)
        {
            GeometricSpace = geometricSpace;

            Update(linearElements);
        }

        /// <summary>
        /// Reuses existing entities by position and reassigns their geometry, appends new ones for
        /// extra elements, then trims the tail. For example, 3 stored and 2 given leaves 2; 2
        /// stored and 4 given adds 2.
        /// </summary>
        internal void Update(IEnumerable<LinearElement> linearElements)
        {
            int index = 0;
            foreach (LinearElement linearElement in linearElements)
            {
                // Null elements are skipped by Add but still advance the index. A null past the
                // current count therefore leaves a gap, and later elements are compared against a
                // shifted count.
                if (index >= m_linearEntityList.Count)
                    Add(linearElement);
                else
                    (m_linearEntityList[index] as LinearEntity2d).AssignGeometry(linearElement);

                index++;
            }

            while (m_linearEntityList.Count > index)
                m_linearEntityList.RemoveAt(index);
        }

        /// <summary>
        /// Entities are marked as internal construction geometry because they only feed this
        /// polygon.
        /// </summary>
        private void Add(LinearElement linearElement)
        {
            if (linearElement != null)
            {
                LinearEntity2d linearEntity2d = (GeometricSpace as TwoDSpace).GetLinearEntity2dFactory().CreateLinearEntity2d(linearElement);

                linearEntity2d.GeometryClass = GeometryClass.InternalConstruction;
                m_linearEntityList.Add(linearEntity2d);
            }
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets the number of linear entities within this linear entity collection.
        /// </summary>
        public int NumberOfLinearEntities { get { return m_linearEntityList.Count; } }

        internal IList LinearEntityList { get { return m_linearEntityList; } set { m_linearEntityList = value; } }
        public IEnumerable<LinearEntity> LinearEntities
        {
            get
            {
                {
                    foreach (LinearEntity linearEntity in m_linearEntityList)
                        yield return linearEntity;
                }
            }
        }

        /// <summary>
        /// Gets the unioned polygons to support FDO (deprecated)
        /// </summary>
        public IList<IList<DPoint3d>> UnionedPolygons
        {
            // Strokes each plan geometry by chord into a separate vertex list; unlike
            // UnionedCurveVector, this keeps Z and does not drop duplicate or colinear points.
            get
            {
                List<IList<DPoint3d>> polygons = new List<IList<DPoint3d>>();
                foreach (LinearEntity linearEntity in LinearEntities)
                {
                    var linestring = linearEntity.PlanGeometry.StrokeByChord(Helpers.DefaultCurveStroking);
                    polygons.Add(linestring.GetVertices());
                }

                return polygons;
            }
        }

        /// <summary>
        /// Gets the union of the polygons in this collection
        /// </summary>
        public CurveVector UnionedCurveVector
        {
            get
            {
                // The result is a union region; each stroked entity is added as its own outer
                // loop, and the union is left to the region's boundary type.
                CurveVector unionedCV = new CurveVector(CurveVector.BoundaryType.UnionRegion);
                foreach (LinearEntity linEntity in LinearEntities)
                {
                    LinearPointCollection pts = linEntity.PlanGeometry.StrokeByChord(Helpers.DefaultCurveStroking);

                    List<DPoint3d> preprocessedPts = new List<DPoint3d>();
                    {
                        foreach (DPoint3d pt in pts.GetVertices())
                        {
                            // Flattens Z to 0 so the loop lies on the X-Y plane.
                            DPoint3d preprocessedPt = new DPoint3d(pt.X, pt.Y, 0);

                            // Drops consecutive points within POINT_TOLERANCE of the last kept
                            // point, so repeated vertices do not form zero-length segments.
                            if (preprocessedPts.Count <= 0 ||
                                preprocessedPts[preprocessedPts.Count - 1].Distance(preprocessedPt) > ComparisonHelpers.POINT_TOLERANCE)
                                preprocessedPts.Add(preprocessedPt);
                        }
                    }

                    preprocessedPts = Helper.RemoveColinearPoints2D(preprocessedPts.ToArray(), Helper.CorridorClippingBoundaryTol);

                    //When removing colinear points it may end up with only two points which would result in a invalid curve (GetTotalCurveVectorLength != 0 would fail)
                    if (preprocessedPts.Count > 2)
                    {
                        CurveVector curveVector = CurveVector.CreateLinear(preprocessedPts, CurveVector.BoundaryType.Outer);
                        // Entities that collapse to two points or fewer after colinear removal are
                        // skipped, so an empty or degenerate plan adds nothing and the union may
                        // have no children.
                        unionedCV.Add(CurvePrimitive.CreateChildCurveVectorSwapFromSource(curveVector));
                    }
                }

                return unionedCV;
            }
        }

        #endregion

        #region IPlanar4dElement

        /// <summary>
        /// Transforms the object instance based on the input tranform
        /// </summary>
        /// <param name="transform">Input geometric transform to be applied </param>
        /// <remarks> Warning: This method is intended solely for client of the object library. Not usage within the object libary is permitted.
        /// <para>
        /// Warning: Different properties and methods will operate correctly assuming the transformation applied to the object is 2D.
        /// </para>
        /// </remarks>  
        public override void Transform(DTransform3d transform)
        {
            // Each linear entity is transformed in place; the polygon keeps no geometry of its own
            // beyond these entities.
            foreach (LinearEntity entity in m_linearEntityList)
            {
                entity.Transform(transform);
            }
        }

        public override Type ApplicationFeatureDefinitionType
        {
            get { return typeof(Bentley.RalmeNo.GeometryModel.ContentManagement.LinearObjectSettings); }
        }
    
        #endregion
    }
}
