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
    public class DTMEntityByElementsReportHelper : DTMEntityReportHelper
    {
        private DTMEntityByElementsReportHelper()
        {
        }

        /// <summary>
        /// Every operation below looks features up through this rule, so it must be non-null before
        /// any of them is called.
        /// </summary>
        public DTMEntityByElementsReportHelper(DTMEntityByElementsRule rule)
        {
            m_rule = rule;
        }

        /// <summary>
        /// Spot features map either to a single point entity or to one point of a point group; any
        /// other feature type maps to a linear entity. Returns false when no owning element is
        /// found.
        /// </summary>
        public override bool DeleteFeature (DTMFeature feature, DPoint3d pointFeatureLocation, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            reason = DTMEntityReportReasonForFailure.None;

            // Spot features are checked against a single point entity first and only then against
            // a point group, so a feature owned by a lone point never touches a group.
            if (feature.FeatureType == DTMFeatureType.RandomSpots ||
                feature.FeatureType == DTMFeatureType.GroupSpots)
                {
                //Try to find a PointEntity associated with feature
               PointEntity pointEntity = m_rule.GetPointEntityByFeatureID(feature.Id);
                if (pointEntity != null)
                    {

                    //Mark Point for Deletion
                    m_rule.Remove((PointEntity3d)pointEntity);

                    //return true
                    return true;
                    }

                if (pointEntity == null)
                {
                    //Try to find a PointGroup associated with feature
                    PointGroup pointGroup = m_rule.GetPointGroupByFeatureID(feature.Id);
                    // For a group only the feature is removed from the terrain and the nearest
                    // point is detached from the group; the group itself survives.
                    if (pointGroup != null)
                    {
                        //remove Feature from BaseObject
                        m_rule.TargetDTMEntity.DTM.DeleteFeatureById(feature.Id);
                        //find point closest to pointFeatureLocation
                        double smallestDistance = Double.MaxValue;
                        PointEntity3d pointToDisconnect = null;
                        // Nearest point by 3D distance; with an empty group nothing is detached,
                        // but the feature is still deleted and the terrain touched.
                        foreach (PointEntity3d point in pointGroup.PointEntities)
                        {
                            double distance = BCMath.Distance3d(point.Coordinates.X,
                                point.Coordinates.Y,
                                point.Coordinates.Z,
                                pointFeatureLocation.X,
                                pointFeatureLocation.Y,
                                pointFeatureLocation.Z);

                            // Strict less-than keeps the first of two equally near points.
                            if (distance < smallestDistance)
                            {
                                smallestDistance = distance;
                                pointToDisconnect = point;
                            }
                        }

                        //remove pointFromArray - DisconnectFromParent - assign point to empty array.
                        if (pointToDisconnect != null)
                        {
                            pointGroup.Remove(pointToDisconnect);
                            objectSpace.PersistChanges(pointGroup);
                        }

                        //Call Touch on targetDTMEntity
                        m_rule.TargetDTMEntity.Touch();

                        //Return true;
                        return true;
                    }
                }
            }
            else
            {
                // For linear features the whole owning entity is removed from the rule, not just
                // the picked segment.
                LinearEntity linearEntity = m_rule.GetLinearEntityByFeatureId(feature.Id, feature.FeatureType);
                if (linearEntity != null)
                {
                    m_rule.Remove(linearEntity);
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Sets the elevation at the vertex nearest the picked location. For linear features a
        /// vertex is inserted when the pick lies between vertices. Plan geometry and profiled
        /// elements are refused with a reason.
        /// </summary>
        public override bool AdjustFeaturePoint(DTMFeature feature, DPoint3d pointLocation, double newZLevel, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            reason = DTMEntityReportReasonForFailure.None;
            if (feature.FeatureType == DTMFeatureType.RandomSpots ||
                feature.FeatureType == DTMFeatureType.GroupSpots)
            {
                //Try to find PointEntity associated with Feature
                PointEntity3d pointEntity = (PointEntity3d)m_rule.GetPointEntityByFeatureID(feature.Id);
                if (pointEntity != null)
                {
                    //Change the z value of the result PointEntity
                    pointEntity.Coordinates = new DPoint3d(pointEntity.Coordinates.X, pointEntity.Coordinates.Y,
                        newZLevel);

                    //persist changes made to the PointEntity.
                    objectSpace.PersistChanges(pointEntity); 
                }
                else
                {
                    //Try to find PointGroup associated with Feature
                    PointGroup pointGroup = m_rule.GetPointGroupByFeatureID(feature.Id);
                    // When the group is empty, or no group is found, nothing changes, yet the
                    // method still returns true.
                    if (pointGroup != null)
                    {                        
                        //Find point in point group closest (to pointLocation)
                        double smallestDistance = Double.MaxValue;
                        PointEntity3d pointToAdjust = null;
                        foreach (PointEntity3d point in pointGroup.PointEntities)
                        {
                            double distance = BCMath.Distance3d(point.Coordinates.X,
                                point.Coordinates.Y,
                                point.Coordinates.Z,
                                pointLocation.X,
                                pointLocation.Y,
                                pointLocation.Z);

                            if (distance < smallestDistance)
                            {
                                smallestDistance = distance;
                                pointToAdjust = point;
                            }
                        }

                        //Change the z value of the PointEntity.
                        //Mark object for persist.
                        if (pointToAdjust != null)
                        {
                            pointToAdjust.Coordinates = new DPoint3d(pointToAdjust.Coordinates.X, 
                                pointToAdjust.Coordinates.Y,
                                newZLevel);

                            //persist changes made to the PointEntity.
                            objectSpace.PersistChanges(pointToAdjust);
                            // Both the point and its group are persisted so the group picks up the
                            // changed member.
                            objectSpace.PersistChanges(pointGroup);
                        }
                    }
                }
            }
            else
            {
                LinearEntity linearEntity = m_rule.GetLinearEntityByFeatureId(feature.Id, feature.FeatureType);
                if (linearEntity == null)
                {
                    reason = DTMEntityReportReasonForFailure.CannotFindElementInRule;
                    return false;
                }

                LinearEntity2dInPlan linearEntity2d = linearEntity as LinearEntity2dInPlan;
                LinearEntity3d linearEntity3d = linearEntity as LinearEntity3d;
                // A 2D plan entity has no elevations of its own to edit, so its heights cannot be
                // changed here.
                if (linearEntity2d != null)
                {
                    if (linearEntity2d.ActiveProfileGeometry != null)
                        reason = DTMEntityReportReasonForFailure.DefinedProfileOnElement;
                    else
                        reason = DTMEntityReportReasonForFailure.CannotAdjustPlanGeometry;

                    return false;
                }
                else
                {
                    if (linearEntity3d == null)
                    {
                        reason = DTMEntityReportReasonForFailure.InvalidGeometryType;
                        return false;
                    }

                    //Exit if there is a secondary profile defined
                    if (linearEntity3d.ParentActiveLinearEntity2dInPlan != null &&
                        linearEntity3d.ParentActiveLinearEntity2dInPlan.ActiveProfileGeometry != null)
                    {
                        reason = DTMEntityReportReasonForFailure.DefinedProfileOnElement;
                        return false;
                    }
                }

                //Get the entities connected to the feature - We may need to disconnect it from the rule 
                //and create a new one for this entity
                List<DPoint3d[]> linearEntityPoints = DTMEntityByElementsRule.GetEntityPoints(linearEntity, feature.FeatureType);

                double smallestDistance = Double.MaxValue;
                // The pair (adjustmentIndex, segmentIndexOfSmallestDistance) addresses the nearest
                // vertex as array number and position within that array.
                int segmentIndexOfSmallestDistance = 0;
                int featureIndex = 0;
                int adjustmentIndex = 0;

                // Locate the point to adjust on the element.
                // On Complexes there may be many arrays of points - search them all
                foreach (DPoint3d[] pointArray in linearEntityPoints)
                {
                    for (int i = 0; i < pointArray.Length; i++)
                    {
                        DPoint3d point = pointArray[i];

                        //Find point in point group closest (to pointLocation)
                        double distance = BCMath.Distance3d(point.X,
                            point.Y,
                                point.Z,
                            pointLocation.X,
                            pointLocation.Y,
                            pointLocation.Z);

                        if (distance < smallestDistance)
                        {
                            segmentIndexOfSmallestDistance = i;
                            adjustmentIndex = featureIndex;
                            smallestDistance = distance;
                        }
                    }
                    // Counts arrays, not points, so it stays in step with the index in
                    // linearEntityPoints.
                    featureIndex++;
                }

                // Adjust the point we identified above or if the point was not on
                // the element (distance is not 0) then insert it on the element

                // "Empirical based tolerance value..."
                // Tests of calculations of distance3d and distance2d
                // on points  that should be on the same position showed some windows
                // floating point imprecision that resulted in differences between the
                // values calculated at 0.00000000000001 for example. Care is needed
                // since some tests are made with based units of meters and 0.001 means
                // that points like (0, 0.001, 0) and (0, 0, 0) should be equal but
                // (0.001, 0.001, 0) and (0, 0, 0) will not be.
                List<DPoint3d> newPoints = new List<DPoint3d>();
                // Only the array holding the nearest vertex is copied and edited; the other arrays
                // are reused unchanged when rebuilding.
                newPoints.AddRange(linearEntityPoints[adjustmentIndex]);

                // A pick within 0.0001 of an existing vertex just changes that vertex's Z.
                if (smallestDistance <= 0.0001)
                {
                    newPoints[segmentIndexOfSmallestDistance] = new DPoint3d(newPoints[segmentIndexOfSmallestDistance].X,
                    newPoints[segmentIndexOfSmallestDistance].Y, newZLevel);
                }
                else
                {
                    LinearElement linearElement = new LineString3d(newPoints.ToArray());
                    // Both the pick and the nearest vertex are projected onto the string so they
                    // can be compared by distance along it.
                    LinearPoint linearPointOfPointToAdjust = linearElement.ProjectPointOnPerpendicular(new DPoint3d(pointLocation.X, pointLocation.Y, pointLocation.Z));
                    LinearPoint distanceAlongPointToAdjust = linearElement.ProjectPointOnPerpendicular(newPoints[segmentIndexOfSmallestDistance]);

                    // A pick off to the side of the vertex but at the same station still edits the
                    // vertex instead of adding a new one.
                    if (Math.Abs(linearPointOfPointToAdjust.DistanceAlong - distanceAlongPointToAdjust.DistanceAlong) <= 0.0001)
                    {
                        newPoints[segmentIndexOfSmallestDistance] = new DPoint3d(newPoints[segmentIndexOfSmallestDistance].X,
                        newPoints[segmentIndexOfSmallestDistance].Y, newZLevel);
                    }
                    else
                    {
                        // A pick beyond the vertex gets a new vertex after it. A pick before the
                        // vertex gets one before it. Example: vertex at station 10, pick at 12,
                        // insert at index+1.
                        if (linearPointOfPointToAdjust.DistanceAlong > distanceAlongPointToAdjust.DistanceAlong)
                        {
                            //Add point
                            newPoints.Insert(segmentIndexOfSmallestDistance + 1,
                                new DPoint3d(pointLocation.X, pointLocation.Y, newZLevel));

                            //Since the point is very close to the original segment, then consider the original segment as
                            //the location of the user-defined point
                            if (0.0001 >= (linearPointOfPointToAdjust.DistanceAlong - distanceAlongPointToAdjust.DistanceAlong))
                                newPoints.RemoveAt(segmentIndexOfSmallestDistance);
                        }
                        else
                        {
                            //Add point
                            if (linearPointOfPointToAdjust.DistanceAlong < distanceAlongPointToAdjust.DistanceAlong)
                            {
                                //Add point
                                newPoints.Insert(segmentIndexOfSmallestDistance,
                                    new DPoint3d(pointLocation.X, pointLocation.Y, newZLevel));

                                //Since the point is very close to the original segment, then consider the original segment as
                                //the location of the user-defined point
                                if (0.0001 >= (distanceAlongPointToAdjust.DistanceAlong - linearPointOfPointToAdjust.DistanceAlong))
                                    newPoints.RemoveAt(segmentIndexOfSmallestDistance + 1);
                            }
                        }
                    }
                }

                // A single array is written back as one line string; if GetEntityPoints returned
                // no arrays, the indexing above has already failed.
                if (linearEntityPoints.Count == 1)
                {
                    LineString3d newLineString3d = new LineString3d(newPoints.ToArray());
                    linearEntity3d.AssignGeometryNoClone(newLineString3d);
                }
                else if (linearEntityPoints.Count > 1)
                {
                    // This is a complex feature so rebuild the complex, fixing up the specific element that
                    // we modified above - 
                    LinearElement[] linearElements = new LinearElement[linearEntityPoints.Count];

                    for (int i = 0; i < linearEntityPoints.Count; i++)
                    {
                        if (i == adjustmentIndex)
                        {
                            DPoint3d[] newPointsSelectedIndex = newPoints.ToArray();
                            linearElements[i] = new LineString3d(newPointsSelectedIndex);
                        }
                        else
                        {
                            DPoint3d[] newPointsNotSelectedIndex = linearEntityPoints[i];
                            linearElements[i] = new LineString3d(newPointsNotSelectedIndex);
                        }
                    }

                    LinearComplex newLineStringComplex = new LinearComplex(linearElements);
                    linearEntity3d.AssignGeometryNoClone(newLineStringComplex);

                    //Do not build a standard element - at this point we don't know what type of element
                    //it should be - e.g. if we are an island or a breakline - we don't want to polygon 
                    //the complex slice into its features
                }

                // Persisted once after either rebuild path.
                objectSpace.PersistChanges(linearEntity3d);
            }

            return true;
        }

        /// <summary>
        /// Removes the vertex within tolerance of the pick. A two-point segment keeps its vertex
        /// count and only gets the terrain level. Returns false if no vertex is close enough.
        /// </summary>
        public override bool RemoveFeaturePoint(DTMFeature feature, double dtmLevel,
            DPoint3d pointLocation, IObjectTracker objectSpace, out DTMEntityReportReasonForFailure reason)
        {
            reason = DTMEntityReportReasonForFailure.None;
            if (feature.FeatureType == DTMFeatureType.RandomSpots ||
                feature.FeatureType == DTMFeatureType.GroupSpots)
            {
                //Check to see if the feature is associated with a pointEntity - if it is then add
                //the point entity to the list of objects for deletion
                {
                    //Find PointEntity associated with Feature
                    PointEntity3d pointEntity = (PointEntity3d)m_rule.GetPointEntityByFeatureID(feature.Id);
                    if (pointEntity != null)
                    {
                        //Mark the point entity for deletion (actual deletion only occurs on persist)
                        objectSpace.MarkForDeletion(pointEntity);
                        //persist changes made to the PointEntity.
                        objectSpace.PersistChanges(pointEntity); 
                        return true;
                    }
                }

                // Reached only when no single point entity owns the feature.
                PointGroup pointGroup = m_rule.GetPointGroupByFeatureID(feature.Id);

                if (pointGroup != null)
                {
                    //Find point in point group closest (to pointLocation)
                    double smallestDistance = Double.MaxValue;
                    PointEntity3d pointToAdjust = null;
                    foreach (PointEntity3d point in pointGroup.PointEntities)
                    {
                        double distance = BCMath.Distance3d(point.Coordinates.X,
                            point.Coordinates.Y,
                            point.Coordinates.Z,
                            pointLocation.X,
                            pointLocation.Y,
                            pointLocation.Z);

                        if (distance < smallestDistance)
                        {
                            smallestDistance = distance;
                            pointToAdjust = point;
                        }
                    }

                    //Remove the point from the pointGroup
                    //Mark object for deletion to perist.
                    if (pointToAdjust != null)
                    {
                        // Detach from the group and persist the group before deleting the point,
                        // so the group does not keep referring to a point marked for deletion.
                        pointGroup.Remove(pointToAdjust);
                        objectSpace.PersistChanges(pointGroup);
                        //Mark the point entity for deletion (actual deletion only occurs on persist)
                        objectSpace.MarkForDeletion(pointToAdjust);

                        //persist changes made to the PointEntity.
                        objectSpace.PersistChanges(pointToAdjust);
                        return true;
                    }
                }
            }
            else
            {
                LinearEntity linearEntity = m_rule.GetLinearEntityByFeatureId(feature.Id, feature.FeatureType);
                if (linearEntity == null)
                {
                    reason = DTMEntityReportReasonForFailure.CannotFindElementInRule;
                    return false;
                }

                LinearEntity3d linearEntity3d = linearEntity as LinearEntity3d;
                LinearEntity2dInPlan linearEntity2d = linearEntity as LinearEntity2dInPlan;
                // Plan and profiled elements are refused for the same reasons as in
                // AdjustFeaturePoint.
                if (linearEntity2d != null)
                {
                    //Ideally, if there is a profile defined on this element, then there is the
                    //possibility of deleting geometry through profiling deletion
                    if (linearEntity2d.ActiveProfileGeometry != null)
                        reason = DTMEntityReportReasonForFailure.DefinedProfileOnElement;
                    else
                        reason = DTMEntityReportReasonForFailure.CannotAdjustPlanGeometry;

                    return false;
                }
                else
                {
                    if (linearEntity3d == null)
                    {
                        reason = DTMEntityReportReasonForFailure.InvalidGeometryType;
                        return false;
                    }


                    //Exit if there is a secondary profile defined
                    if (linearEntity3d.ParentActiveLinearEntity2dInPlan != null &&
                        linearEntity3d.ParentActiveLinearEntity2dInPlan.ActiveProfileGeometry != null)
                    {
                        reason = DTMEntityReportReasonForFailure.DefinedProfileOnElement;
                        return false;
                    }
                }

                //Get the entities connected to the feature - We may need to disconnect it from the rule 
                //and create a new one for this entity
                List<DPoint3d[]> linearEntityPoints = DTMEntityByElementsRule.GetEntityPoints(linearEntity, feature.FeatureType);

                //Locate the point to adjust on the element
                //On Complexes there may be many arrays of points - search them all
                int smallestDifferenceIndex = 0;
                int featureIndex = 0;
                double smallestDistance = Double.MaxValue;
                int smallestDistanceIndex = 0;
                foreach (DPoint3d[] pointArray in linearEntityPoints)
                {
                    for (int i = 0; i < pointArray.Length; i++)
                    {
                        DPoint3d point = pointArray[i];

                        //Find point in point group closest (to pointLocation)
                        double distance = BCMath.Distance3d(point.X,
                            point.Y,
                                point.Z,
                            pointLocation.X,
                            pointLocation.Y,
                            pointLocation.Z);

                        if (distance < smallestDistance)
                        {
                            smallestDistanceIndex = i;
                            smallestDifferenceIndex = featureIndex;
                            smallestDistance = distance;
                        }
                    }
                    featureIndex++;
                }

                //Remove point if distance is CloseEnough 
                List<DPoint3d> newPoints = new List<DPoint3d>();
                newPoints.AddRange(linearEntityPoints[smallestDifferenceIndex]);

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
                    // Dropping a vertex from a two-point array would leave a degenerate segment,
                    // so its Z is set to dtmLevel instead.
                    if (newPoints.Count == 2)
                        newPoints[smallestDistanceIndex] = new DPoint3d(newPoints[smallestDistanceIndex].X,
                        newPoints[smallestDistanceIndex].Y, dtmLevel);
                    else
                        newPoints.RemoveAt(smallestDistanceIndex);

                    if (linearEntityPoints.Count == 1)
                    {
                        //One Array of points
                        LineString3d newLineString3d = new LineString3d(newPoints.ToArray());
                        linearEntity3d.AssignGeometryNoClone(newLineString3d);
                    }
                    else
                    {
                        LinearElement[] linearElements = new LinearElement[linearEntityPoints.Count];
                        for (int i = 0; i < linearEntityPoints.Count; i++)
                        {
                            if (i == smallestDifferenceIndex)
                            {
                                DPoint3d[] newPointsSelectedIndex = newPoints.ToArray();
                                linearElements[i] = new LineString3d(newPointsSelectedIndex);
                            }
                            else
                            {
                                DPoint3d[] newPointsNotSelectedIndex = linearEntityPoints[i];
                                linearElements[i] = new LineString3d(newPointsNotSelectedIndex);
                            }
                        }

                        LinearComplex newLineStringComplex = new LinearComplex(linearElements);
                        linearEntity3d.AssignGeometryNoClone(newLineStringComplex);
                    }

                    objectSpace.PersistChanges(linearEntity3d);
                    return true;
                }
            }

            return false;
        }

        private DTMEntityByElementsRule m_rule;
    }
}
