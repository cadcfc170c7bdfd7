using System;
using System.Collections.Generic;
using System.Linq;

using Bentley.Exceptions;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.GMInternal;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Formatting;

using Bentley.RalmeNo.Geometry;
using CifGeom = Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Objects.Data;
using Bentley.RalmeNo.Objects.DataNonInt;
using Bentley.RalmeNo.Objects.RuleManagement;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// DTM Support functions
    /// </summary>
    public class DTMEntitySourceHelper : DTMEntityReportHelper
    {
        private DTMEntitySourceHelper()
        {
        }

        /// <summary>
        /// Edits go straight to the terrain's own feature data rather than to any rule elements.
        /// </summary>
        public DTMEntitySourceHelper(DTMEntity entity)
        {
            m_targetDTMEntity = entity;
        }

        public override bool DeleteFeature (DTMFeature feature, DPoint3d pointFeatureLocation, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            reason = DTMEntityReportReasonForFailure.None;
            // A null feature is reported as failure while reason stays None.
            if (feature == null)
                return false;

            m_targetDTMEntity.DTM.DeleteFeatureById(feature.Id);

            //Call Touch on targetDTMEntity
            m_targetDTMEntity.Touch();
            return true;
        }

        public override bool AdjustFeaturePoint(DTMFeature feature, DPoint3d pointLocation,
            double newZLevel, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            reason = DTMEntityReportReasonForFailure.None;
            DTM dtm = m_targetDTMEntity.DTM;

            // Feature points can only be replaced in data state, so a triangulated terrain is
            // converted first.
            if (dtm.GetDtmState() != DtmState.Data)
                dtm.ConvertToDataState();

            DPoint3d[] points = feature.GetElementPoints(0);
            List<DPoint3d> adjustedPoints = new List<DPoint3d>();
            adjustedPoints.AddRange(points);
            bool sucessful = false;
            // Every vertex within 0.0001 in plan is adjusted, not only the first one found; Z is
            // ignored in this match.
            for (int i = 0; i < adjustedPoints.Count; i++)
            {
                DPoint3d point = adjustedPoints[i];

                // "Empirical based tolerance value..."
                // Tests of calculations of distance3d and distance2d
                // on points  that should be on the same position showed some windows
                // floating point imprecision that resulted in differences between the
                // values calculated at 0.00000000000001 for example. Care is needed
                // since some tests are made with based units of meters and 0.001 means
                // that points like (0, 0.001, 0) and (0, 0, 0) should be equal but
                // (0.001, 0.001, 0) and (0, 0, 0) will not be.
                if (Math.Abs(pointLocation.DistanceXY(point)) <= 0.0001)
                {
                    adjustedPoints[i] = new DPoint3d(adjustedPoints[i].X, adjustedPoints[i].Y, newZLevel);
                    sucessful = true;
                }
            }

            if (!sucessful)
            {
                // With no matching vertex, a new vertex is inserted before the first vertex whose
                // station lies beyond the pick. Example: stations 0, 5, 10 and a pick at 7 give an
                // insert at index 2.
                LineString3d lineString = new LineString3d(points);
                LinearPoint linearPoint = lineString.ProjectPointOnPerpendicular(pointLocation);
                int i = 0;
                foreach (DPoint3d p in points)
                {
                    LinearPoint distAlong =
                        lineString.ProjectPointOnPerpendicular(p);

                    // If the pick lies past the last vertex, nothing is inserted, yet the feature
                    // is still replaced and true is returned.
                    if (distAlong.DistanceAlong > linearPoint.DistanceAlong)
                    {
                        // The projected plan position is used, not the raw pick, so the new vertex
                        // lies on the string.
                        adjustedPoints.Insert(i, new DPoint3d(linearPoint.Coordinates.X,
                            linearPoint.Coordinates.Y, newZLevel));
                        break;
                    }
                    i++;
                }
            }

            dtm.ReplaceFeaturePoints(feature.Id, adjustedPoints.ToArray());
            m_targetDTMEntity.Touch();

            return true;
        }

        public override bool RemoveFeaturePoint(DTMFeature feature, double dtmLevel,
            DPoint3d pointLocation, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            reason = DTMEntityReportReasonForFailure.None;
            DTM dtm = m_targetDTMEntity.DTM;

            if (dtm.GetDtmState() != DtmState.Data)
                dtm.ConvertToDataState();

            DPoint3d[] points = feature.GetElementPoints(0);
            List<DPoint3d> adjustedPoints = new List<DPoint3d>();
            adjustedPoints.AddRange(points);

            double smallestDistance = Double.MaxValue;
            // Stays -1 only for a feature without points; then the tolerance test fails and false
            // is returned.
            int smallestDistanceIndex = -1;


            for (int i = 0; i < adjustedPoints.Count; i++)
            {
                DPoint3d point = adjustedPoints[i];

                double dist = Math.Abs(BCMath.Distance3d(pointLocation.X, pointLocation.Y, pointLocation.Z,
                    point.X, point.Y, point.Z));
                if (dist < smallestDistance)
                {
                    smallestDistance = dist;
                    smallestDistanceIndex = i;
                }
            }


            // "Empirical based tolerance value..."
            // Tests of calculations of distance3d and distance2d
            // on points  that should be on the same position showed some windows
            // floating point imprecision that resulted in differences between the
            // values calculated at 0.00000000000001 for example. Care is needed
            // since some tests are made with based units of meters and 0.001 means
            // that points like (0, 0.001, 0) and (0, 0, 0) should be equal but
            // (0.001, 0.001, 0) and (0, 0, 0) will not be.
            if (smallestDistance <= 0.0001)
            {
                // A two-point feature keeps both vertices and takes dtmLevel, so the feature is
                // not reduced to a single point.
                if (adjustedPoints.Count == 2)
                    adjustedPoints[smallestDistanceIndex] = new DPoint3d(adjustedPoints[smallestDistanceIndex].X,
                    adjustedPoints[smallestDistanceIndex].Y, dtmLevel);
                else
                    adjustedPoints.RemoveAt(smallestDistanceIndex);

                dtm.ReplaceFeaturePoints(feature.Id, adjustedPoints.ToArray());
                m_targetDTMEntity.Touch();
                return true;
            }

            return false;
        }

        DTMEntity m_targetDTMEntity;
    }
}
