using System;
using System.Collections.Generic;

using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.Data;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry.ScalableMesh;
using Bentley.RalmeNo.Objects.Data.Dao;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.GeometryNET;
using Bentley.TerrainModelNET;

using Bentley.RalmeNo.CadSystem.Interfaces;

namespace Bentley.RalmeNo.GeometryModel
{
    ///<summary>
    /// Terrain source built from the currently selected elements
    ///</summary>
    public sealed class DTMEntityBySelectedElementsSource : DTMEntitySource
    {
        #region Selection Set provider implementaion for desktop (other may be custome)
        /// <summary>
        /// Base class used to create implementation for obtaining targets
        /// </summary>
        public abstract class SelectionSetProvider
        {
            /// <summary>
            /// Default parameterless constructor
            /// </summary>
            protected SelectionSetProvider() { }

            /// <summary>
            /// Number of selected elements
            /// </summary>
            public abstract int NumberOfSelectedElements { get; }

            /// <summary>
            /// Selected elements
            /// </summary>
            /// <returns></returns>
            public abstract IEnumerable<Entity> GetSelectedElements(IObjectTracker objectSpace);
        }
        #endregion Selection Set provider implementaion for desktop (other may be custome)

        #region Fields
        private DTM m_temporaryMesh;
        private DTMFeatureType m_meshFeatureType = DTMFeatureType.Breakline;
        private DTMFeatureType m_featureType = DTMFeatureType.Breakline;
        private ProgressController m_controller = null;
        #endregion

        #region Constructors

        private DTMEntityBySelectedElementsSource() : base()
        {
        }


        /// <summary>
        /// CReate an empty element
        /// </summary>
        /// <returns></returns>
        internal static DTMEntityBySelectedElementsSource Create()
        {
            return new DTMEntityBySelectedElementsSource();
        }

        /// <summary> 
        /// Stores a reference to all currently selected elements and a triangulation of graphics to
        /// update the terrain model.  The terrain triangulation will be recalculated when 
        /// UpdateTarget() is called.
        /// </summary>
        /// <param name="selectionProvider">Secection Set provider instance</param>
        /// <param name="triangulationSettings">Save the settings to use in <see cref="UpdateTarget()"/></param>
        /// <param name="civModel"></param>
        /// <param name="targetDTMEntity">Save a reference to this target to use in <see cref="UpdateTarget()"/></param>
        /// <param name="objectSpace">Object space.  A null value is alloweg</param>
        /// <param name="featureType">Featuer type to apply for triangulation </param>
        /// <param name="progressController">
        /// The progress controller to update </param>
        public DTMEntityBySelectedElementsSource(
            SelectionSetProvider selectionProvider,
            DTMFeatureType featureType,
            DTMEntityByElementsRuleParams triangulationSettings,
            Model.CivilModel civModel,
            DTMEntity targetDTMEntity,
            IObjectSpace objectSpace, ProgressController progressController)
            : base(civModel, targetDTMEntity, progressController)
        {
            m_featureType = featureType;
            this.m_controller = progressController;
            InternalDTMEntityBySelectedElementsSource(selectionProvider,
                                            triangulationSettings, objectSpace);
        }

        /// <summary> 
        /// Stores a reference to all currently selected elements and a triangulation of graphics to
        /// update the terrain model.  The terrain triangulation will be recalculated when 
        /// UpdateTarget() is called.
        /// </summary>
        /// <param name="selectionProvider">Secection Set provider instance</param>
        /// <param name="triangulationSettings">Save the settings to use in <see cref="UpdateTarget()"/></param>
        /// <param name="civModel"></param>
        /// <param name="factory">factory for DTMEntityByElementsSource</param>
        /// <param name="objectSpace">Object space.  A null value is alloweg</param>
        /// <param name="featureType">Featuer type to apply for triangulation </param>
        /// <param name="progressController">
        /// The progress controller to update </param>
        public DTMEntityBySelectedElementsSource(
            SelectionSetProvider selectionProvider,
             DTMFeatureType featureType,
            DTMEntityByElementsRuleParams triangulationSettings,
             Model.CivilModel civModel,
            IDTMEntityFactory factory,
            IObjectSpace objectSpace, ProgressController progressController)
            : base(civModel, factory, progressController)
        {
            m_featureType = featureType;
            this.m_controller = progressController;
            InternalDTMEntityBySelectedElementsSource(selectionProvider,
                                    triangulationSettings, objectSpace);
        }

        private void InternalDTMEntityBySelectedElementsSource(
                                    SelectionSetProvider selectionProvider,
                                    DTMEntityByElementsRuleParams triangulationSettings, 
                                    IObjectSpace objectSpace)
        {
            // Save the new options into the local parameters
            SetTriangulationParameters(
                triangulationSettings.PointTolerance.Value,
                triangulationSettings.LineTolance.Value,
                triangulationSettings.EdgeTrimmingOption.Value,
                triangulationSettings.MaxSide.Value);

            // The target is built right away from the current selection, using the settings just
            // stored.
            UpdateTarget(selectionProvider, objectSpace);
        }

        #endregion
        #region Properties

        /// <summary>
        /// Terrain feature types
        /// </summary>
        /// <value>The type of the feature.</value>
        public DTMFeatureType FeatureType
        {
            get { return m_featureType; }
            set { m_featureType = value; }
        }
        /// <summary>
        /// Removes this source from the target terrain and retriangulates it
        /// </summary>
        /// <param name="objectSpace"></param>
        public override void Delete(IObjectSpace objectSpace)
        {
            if (TargetDTMEntity == null) return;

            DTMEntity entity = TargetDTMEntity;

            // The source is removed before retriangulating, so the rebuilt terrain no longer
            // depends on it.
            entity.RemoveSource(this);

            DTM dtm = entity.DTM;
            dtm.DeleteFeaturesByUserTag(UserTag);
            TriangulateDTM(dtm);
            entity.AssignDTM(dtm);
            entity.Touch();

            // Without an object space the changed terrain stays in memory, and nothing is
            // persisted and no transaction is closed.
            if (objectSpace != null)
            {
                objectSpace.PersistChanges(entity);
                objectSpace.CloseCurrentTransaction();                
            }

        }

        /// <summary>
        /// This case is called when the derived classes doesn't support selection set and ISelectionSetProvider interface instance 
        /// is not passed to UpdateTarget.  In this case exception is returned
        /// </summary>
        /// <param name="objectSpace">The object space</param>
        /// <returns>Exception is always returned</returns>
        /// <exception cref="Exception">Exception is thrown because selection set is not supported</exception>
        public override bool UpdateTarget(IObjectSpace objectSpace)
        {
            // In this case the UpdateTarget(ISelectionSetProvider ...) version must be called 
            // with an instance of custom implemenation of ISelectionSetProvider interface
            throw new Exception("UpdateTarget with ISelectionSetProvider must be used");
        }
        /// <summary>
        /// Update the target the element
        /// </summary>
        /// <param name="selectionSet">The selection set provider</param>
        /// <param name="objectSpace">The object space</param>
        /// <returns>Bool value</returns>
        /// <seealso cref="DTMEntitySource.UpdateTarget(IObjectSpace objectSpace)"/>
        public bool UpdateTarget(SelectionSetProvider selectionSet, IObjectSpace objectSpace)
        {
            if (TargetDTMEntity == null)
                return false;

            // If there's nothing selected, don't allow the update
            if (selectionSet.NumberOfSelectedElements == 0)
                return false;

            // Setup a place to stick new DTM features and a place to stick new mesh features
            GeometricSpace geopspaceThreeD = null;
            GeometricModel geomModel = null;

            if (objectSpace != null)
            {
                geomModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(objectSpace);
                // The 3D space is saved only when it was just created, so an existing one is not
                // persisted again.
                if (geomModel.CreateThreeDSpaceIfNotExist())
                    objectSpace.PersistChanges(geomModel);
                geopspaceThreeD = geomModel.ThreeDSpace;
            }

            DTM dtm = TargetDTMEntity.DTM;

            // Check the existing DTM to see if we have more than one source.  
            // If we do, delete features with the active user tag, otherwise kill the whole DTM and start over
            if (TargetDTMEntity.GetAllDTMEntitySources(objectSpace).Count > 1)
            {
                // Delete only the features associated with this source
                dtm.DeleteFeaturesByUserTag(UserTag);
            }
            else
            {
                // Delete all of the features and start over
                dtm = new DTM();
                // A fresh terrain gets the triangulation settings stored by this source; without
                // them it would triangulate with its own defaults.
                dtm.SetTriangulationParameters(PointTolerance, LineTolerance, EdgeOption.Value, MaxSideLength);
            }


            // Run through all the selected elements to create a data set            
            List<DPoint3d> points = new List<DPoint3d>();
            //Set the Progress bar max value
            if (m_controller != null)
            {
                m_controller.SetMaxProgressValue(selectionSet.NumberOfSelectedElements);
                m_controller.SetProgressStatus(StringLocalizer.Instance.GetLocalizedString("AddingElementNofN"));
            }          
            int count = 0;
            // Progress counts every selected element, including types that add nothing; the type
            // checks go in order, so an entity that is a LinearEntity is never treated as a point,
            // mesh, corridor or CivilObject.
            foreach (Entity entity in selectionSet.GetSelectedElements(objectSpace))
            {
                LinearEntity linearEntity = entity as LinearEntity;
                PointEntity3d pointEntity = entity as PointEntity3d;
                MeshSurfaceEntity meshEntity = entity as MeshSurfaceEntity;
                Corridor corridorEntity = entity as Corridor;
                CivilObject objectEntity = entity as CivilObject;
                PointEntity2dInPlan pointEntity2dIP = entity as PointEntity2dInPlan;
                count++;
                if (m_controller != null)
                {
                    m_controller.SetProgressValue(count);
                }
                if (linearEntity != null)
                {
                    AddLinearEntityToTerrain(dtm, linearEntity, FeatureType);
                }
                else if (pointEntity != null)
                {
                    points.Add(pointEntity.Coordinates);
                }
                else if (pointEntity2dIP != null && pointEntity2dIP.ActivePointEntity3d != null)
                {
                    points.Add(pointEntity2dIP.ActivePointEntity3d.Coordinates);
                }
                // Handle mesh entities that were created from imported graphics.
                else if (meshEntity != null) 
                {
                    AddMeshToTerrain(dtm, meshEntity, FeatureType, objectSpace);
                }
                // Handle Corridor elements
                else if (corridorEntity != null)
                {
                    AddCorridorToTerrain(dtm, corridorEntity, FeatureType, objectSpace);
                }
                //Loop through the children and add those as well
                else if (objectEntity != null)
                {
                    // Only the linear and point children of a compound object are added; meshes
                    // and corridors among the children are ignored.
                    foreach (GeometricEntity childEntity in objectEntity.GetReferenceEntities())
                    {
                        linearEntity = childEntity as LinearEntity;
                        pointEntity = childEntity as PointEntity3d;
                        pointEntity2dIP = childEntity as PointEntity2dInPlan;
                        if (linearEntity != null)
                        {
                            AddLinearEntityToTerrain(dtm, linearEntity, FeatureType);
                        }
                        else if (pointEntity != null)
                        {
                            points.Add(pointEntity.Coordinates);
                        }
                        else if (pointEntity2dIP != null && pointEntity2dIP.ActivePointEntity3d != null)
                        {
                            points.Add(pointEntity2dIP.ActivePointEntity3d.Coordinates);
                        }
                    }
                }

            }

            // Points from all elements are gathered and added as one point feature after the loop,
            // and only when at least one was found.
            if (points.Count > 0)
            {
                dtm.AddPointFeature(points, UserTag);
            }
            
            // Triangulate
            if (m_controller != null)
            {                
                m_controller.SetProgressStatus(StringLocalizer.Instance.GetLocalizedString("Triangulating"));
            }
            
            TriangulateDTM(dtm);

            // Save the state to the terrain entity and get out
            TargetDTMEntity.AssignDTM(dtm);
            // The terrain must be assigned before it is checked, and it is marked Valid only after
            // the check.
            CheckDTM(geopspaceThreeD, objectSpace);
            TargetDTMEntity.State = State.Valid;
            if (objectSpace != null)
                objectSpace.PersistChanges(TargetDTMEntity);

            return true;
        }

        /// <summary>
        /// The optional user tag range used for this type of DTM source.
        /// </summary>
        public override DTMFeatureUserTagRange UserTagRange
        {
            get { return DTMFeatureUserTagRange.DTMFeaturesFromSelectionSet; }
        }

        /// <summary>
        /// The Icon image used for this terrain type.
        /// </summary>
        public override string IconName
        {
            get
            {
                return "Civil_DTM_CreateFromElements";
            }
        }

        /// <summary>
        /// The source name used for this terrain type.
        /// </summary>
        public override string SourceName
        {
            get
            {
                return StringLocalizer.Instance.GetLocalizedString("CreateFromElementsUnlinked");
            }
        }


        #endregion

        #region Private methods

        private void AddLinearEntityToTerrain(DTM dtm, LinearEntity refLinearEntity, DTMFeatureType featureType)
        {
            LinearEntity3d l3d = refLinearEntity as LinearEntity3d;
            // A 3D line that has a 2D in-plan parent is replaced by that parent, so the terrain
            // takes its points from the parent instead.
            if (l3d != null && l3d.ParentActiveLinearEntity2dInPlan != null)
            {
                refLinearEntity = l3d.ParentActiveLinearEntity2dInPlan;
                // ignore the 3D and use its 2D in Plan parent entity
            }

            List<DPoint3d[]> points = DTMEntityByElementsRule.GetEntityPoints(refLinearEntity, featureType);

            // Null points add nothing; one segment is added as one feature, and two or more
            // segments are added together as a single multi-segment feature.
            bool addElementWithMultipleSegments = points != null && points.Count > 1;

            if (points != null)
            {
                if (!addElementWithMultipleSegments)
                {
                    DPoint3d[] linePoints = points[0];

                    dtm.AddLinearFeature(linePoints, featureType, UserTag);
                }
                else // Multiple Segments: For Example: 2D Elements that are represented by lines and arcs
                {
                    dtm.AddFeatureWithMultipleSegments(points, featureType, UserTag);
                }

            }
        }
        /// <summary>
        /// Adds every coordinate as one point feature under this source's tag; an empty sequence
        /// still calls AddPointFeature with an empty list.
        /// </summary>
        private void AddPointEntityToTerrain(DTM dtm, IEnumerable<PointEntity3d> points)
        {

            List<DPoint3d> pNew = new List<DPoint3d>();
            foreach (PointEntity3d p in points)
            {
                pNew.Add(p.Coordinates);
            }
            dtm.AddPointFeature(pNew, UserTag);
        }
        private void AddMeshToTerrain(DTM dtm, MeshSurfaceEntity meshSurfaceEntity, DTMFeatureType featureType
                                 , IObjectSpace objectSpace)
        {
            // Clears any earlier 1900 status for this object, so only a failure from this run is
            // reported under that code.
            RemoveObjectStatus(1900u, objectSpace);

            switch (featureType)
            {
                case DTMFeatureType.Void:
                case DTMFeatureType.BreakVoid:
                case DTMFeatureType.DrapeVoid:
                case DTMFeatureType.Island:
                case DTMFeatureType.Hull:
                case DTMFeatureType.DrapeHull:
                case DTMFeatureType.VoidLine:
                    {
                        // Island and VoidLine become Hole, which the face callback also treats
                        // like BreakVoid and copies every face as a breakline into the target
                        // terrain.
                        if (featureType == DTMFeatureType.Island || featureType == DTMFeatureType.VoidLine)
                            featureType = DTMFeatureType.Hole;

                        //The surface is being turned into a boundary.  
                        //Need to make an interim surface, take its outer boundary
                        //and not include the interim surface in the final dtm
                        m_temporaryMesh = new DTM();
                        // The callback reads this field, so it must be set before GetFaces is
                        // called.
                        m_meshFeatureType = featureType;

                        double tolerance;
                        double lineTolerance;
                        DTMEdgeOption edgeOption;
                        double maxSide;

                        dtm.GetTriangulationParameters(out tolerance, out lineTolerance, out edgeOption, out maxSide);
                        // The interim surface uses RemoveMaxSide with a 0.001 maximum side,
                        // whatever edge option and side length the target terrain has, so that
                        // only the outline of the mesh faces stays.
                        m_temporaryMesh.SetTriangulationParameters(tolerance, lineTolerance, DTMEdgeOption.RemoveMaxSide, 0.001);

                        try
                        {
                            meshSurfaceEntity.GetFaces(MeshFaceCallback, dtm);

                            m_temporaryMesh.Triangulate();
                            //Remove the internal lines
                            m_temporaryMesh.RemoveNoneFeatureHullLines();

                            DPoint3d[] outerHull = m_temporaryMesh.GetBoundary();
                            // A boundary needs at least three points to enclose an area; a shorter
                            // or null result adds nothing.
                            if (outerHull != null && outerHull.Length >= 3)
                            {
                                dtm.AddLinearFeature(outerHull, featureType, UserTag);
                            }

                            // When a DTMException is thrown, this cleanup is skipped and the
                            // interim surface stays in the field until the next mesh replaces it.
                            m_temporaryMesh.Dispose();
                            m_temporaryMesh = null;
                        }
                        catch (Bentley.TerrainModelNET.DTMException ex)
                        {
                            string message = ex.Message;

                            AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 1900u,
                                    "Terrain Element",
                                    StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed"),
                                    StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed") + " - " + message);
                        }
                        break;
                    }
                default:
                    try
                    {
                        // Clearing the interim surface sends the face callback down its direct
                        // path; the feature type has to be stored before GetFaces because the
                        // callback reads it and not the parameter.
                        m_temporaryMesh = null;
                        m_meshFeatureType = featureType;
                        meshSurfaceEntity.GetFaces(MeshFaceCallback, dtm);
                    }
                    catch (Bentley.TerrainModelNET.DTMException ex1)
                    {
                        string message = ex1.Message;

                        AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 1900u,
                                "Terrain Element",
                                StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed"),
                                StringLocalizer.Instance.GetLocalizedString("MeshAdditionToTerrainFailed") + " - " + message);
                    }
                    break;
            }
        }
        void MeshFaceCallback(DPoint3d[] facePoints, bool visible, object param)
        {
            DTM dtm = param as DTM;
            // A null interim surface means the faces go straight into the target terrain with the
            // stored feature type; RandomSpots and GroupSpots are added as points rather than
            // lines.
            if (m_temporaryMesh == null)
            {
                if (m_meshFeatureType == DTMFeatureType.RandomSpots ||
                    m_meshFeatureType == DTMFeatureType.GroupSpots)
                    dtm.AddPointFeature(facePoints, UserTag);
                else
                    dtm.AddLinearFeature(facePoints, m_meshFeatureType, UserTag);
            }
            else
            {
                // While an interim surface exists, every face goes into it as a breakline; only
                // BreakVoid and Hole also send the faces to the target terrain.
                m_temporaryMesh.AddLinearFeature(facePoints, DTMFeatureType.Breakline, UserTag);
                if (m_meshFeatureType == DTMFeatureType.BreakVoid || m_meshFeatureType == DTMFeatureType.Hole)
                {
                    dtm.AddLinearFeature(facePoints, DTMFeatureType.Breakline, UserTag);
                }
            }
        }

        private void AddCorridorToTerrain (DTM dtm, Corridor corridor, DTMFeatureType featureType, 
                            IObjectSpace objectSpace)
        {
            // Clears any earlier 2000 status for this object, so only a failure from this run is
            // reported under that code.
            RemoveObjectStatus(2000u, objectSpace);

            switch(featureType)
            {
                case DTMFeatureType.Void:
                case DTMFeatureType.BreakVoid:
                case DTMFeatureType.DrapeVoid:
                case DTMFeatureType.Island:
                case DTMFeatureType.Hull:
                case DTMFeatureType.DrapeHull:
                case DTMFeatureType.VoidLine:
                    {
                        if (featureType == DTMFeatureType.Island || featureType == DTMFeatureType.VoidLine)
                            featureType = DTMFeatureType.Hole;

                        //Replace corridor with boundary
                        DPoint3d corridorStart = corridor.BaseRule.RangeGeometry.StartPoint.Coordinates;
                        DPoint3d corridorEnd = corridor.BaseRule.RangeGeometry.EndPoint.Coordinates;
                        // A corridor whose start and end fall within 0.01 in plan of each other is
                        // handled here by building the boundary from its final lines, and the
                        // switch is left without reaching the exterior boundary branch below.
                        if (corridorStart.IsWithinToleranceXY(corridorEnd, 0.01))
                        {
                            try
                            {
                                DTM tempDTM = new DTM();
                                double tolerance;
                                double lineTolerance;
                                double maxTrinagleSide;
                                DTMEdgeOption diagonalEdgeSwap;

                                dtm.GetTriangulationParameters
                                    (out tolerance, out lineTolerance, out diagonalEdgeSwap, out maxTrinagleSide);

                                // Unlike the mesh case, the interim corridor surface copies all
                                // four triangulation settings of the target terrain, including its
                                // edge option and maximum side.
                                tempDTM.SetTriangulationParameters(tolerance, lineTolerance, diagonalEdgeSwap, maxTrinagleSide);

                                foreach (LinearEntity3d l3d in corridor.GetFinalLinearEntities())
                                {
                                    List<DPoint3d[]> points = DTMEntityByElementsRule.GetEntityPoints(l3d, DTMFeatureType.Breakline);
                                    if (points != null)
                                    {
                                        foreach (DPoint3d[] p3d in points)
                                        {
                                            if (p3d.Length == 1)
                                            {
                                                tempDTM.AddPointFeature(new DPoint3d(p3d[0].X, p3d[0].Y, p3d[0].Z));
                                            }
                                            else if (p3d.Length > 1)
                                            {
                                                // The points are added to the interim surface
                                                // without a user tag, because that surface is used
                                                // only to find the outer boundary.
                                                tempDTM.AddLinearFeature(p3d, featureType);
                                            }
                                        }
                                    }
                                }

                                tempDTM.Triangulate();
                                //Remove the internal lines
                                tempDTM.RemoveNoneFeatureHullLines();

                                DPoint3d[] outerHull = tempDTM.GetBoundary();
                                if (outerHull != null && outerHull.Length >= 3)
                                {
                                    dtm.AddLinearFeature(outerHull, featureType, UserTag);
                                }

                                tempDTM.Dispose();
                                tempDTM = null;
                            }
                            catch (Bentley.TerrainModelNET.DTMException ex2)
                            {
                                string message = ex2.Message;

                                AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 2000u,
                                        "Terrain Element",
                                        StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed"),
                                        StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed") + " - " + message);
                            }
                            break;
                        }
                        // for Corridor with Match Shapes use ExteriorBoundary
                        try
                        {
                            LinearEntity3d corridorOutterBoundary = corridor.ExteriorBoundary3d;
                            if (corridorOutterBoundary != null)
                            {
                                // Island is passed only to get the boundary points in a shape
                                // form; the feature is added with the caller's feature type.
                                List<DPoint3d[]> points = DTMEntityByElementsRule.GetEntityPoints(corridorOutterBoundary, DTMFeatureType.Island); // that feature type use to build corridor element shape
                                if (points != null  && points.Count == 1)
                                {
                                    dtm.AddLinearFeature(points[0], featureType, UserTag);
                                }
                            }
                        }
                        catch (Bentley.TerrainModelNET.DTMException ex)
                        {
                            string message = ex.Message;

                            AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 2000u,
                                    "Terrain Element",
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed"),
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed") + " - " + message);
                        }
                        break;
                    }

                default:
                    {
                        try
                        {
                            //Corridor Implementation place all corridor points and lines in the DTM
                            foreach (LinearEntity3d l3d in corridor.GetFinalLinearEntities())
                            {                                
                                List<DPoint3d[]> points = DTMEntityByElementsRule.GetEntityPoints(l3d, DTMFeatureType.Breakline);
                                if (points != null)
                                {
                                    foreach (DPoint3d[] p3d in points)
                                    {
                                        if (p3d.Length == 1)
                                        {
                                            // Single corridor points are added with a user tag of
                                            // 0 and not this source's tag, so deleting by UserTag
                                            // does not remove them.
                                            dtm.AddPointFeature(new DPoint3d(p3d[0].X, p3d[0].Y, p3d[0].Z), 0);
                                        }
                                        else if (p3d.Length > 1)
                                        {
                                            dtm.AddLinearFeature(p3d, featureType, UserTag);
                                        }
                                    }
                                }
                            }
                        }
                        catch (Bentley.TerrainModelNET.DTMException ex1)
                        {
                            string message = ex1.Message;

                            AddObjectStatusMessage("DTM", ObjectStatusCategory.ObjectStatusCategoryType.Error, 2000u,
                                    "Terrain Element",
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed"),
                                    StringLocalizer.Instance.GetLocalizedString("AddingCorridorToTerrainFailed") + " - " + message);
                        }                      

                        break;
                    }
            }
        }

        #endregion

        #region Unsupported properties

        /// <summary>
        /// Is this source updateable
        /// </summary>
        public override bool Updateable
        {
            // Returns false because the source keeps no link to the elements and cannot rebuild
            // itself later.
            get { return false; }
        }


        /// <summary>
        /// Allow manual edit if the source is Corridor (UpdateBuildVariation will delete this source 
        /// if not valid)
        /// </summary>
        public override bool AllowManualEdit
        {
            get { return true; } 
        }
        #endregion
    }
}
