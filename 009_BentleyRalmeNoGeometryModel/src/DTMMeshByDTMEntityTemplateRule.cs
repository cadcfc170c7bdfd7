/*
 * Builds a stack of layer mesh surfaces under a design terrain from the depth points of a roadway
 * template, and rebuilds them when the terrain or the rule changes. The constructors attach the
 * rule to a DTMMeshComponent and record the design surface, an optional closed boundary and the
 * template path. They then call ConstructTarget, which Evaluate also calls later. ConstructTarget
 * loads and parses the template XML, then CreateLayerSurfaces gathers one depth, name, mesh
 * feature and point feature per layer. It clips the terrain to the boundary, gets one polyface per
 * depth from CivilDTM.CreateLayerPolyfaces, and clears or renames the old entities. It then
 * updates existing MeshSurfaceEntity objects or creates new ones, optionally adding 3D linear
 * entities traced from the terrain's features. The shared m_templateUpdate flag, set by
 * SetNewTemplateName, decides whether the old surfaces are deleted or reused in place.
 */
using System.Collections.Generic;
using System;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.ContentManagementModel;
using System.Xml;
using Bentley.Civil.RoadwayDesigner;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner;
using Bentley.RalmeNo.Geometry;
using Template = Bentley.RalmeNo.GeometryModel.RoadwayDesigner.Template;

namespace Bentley.RalmeNo.GeometryModel
    {
    /// <summary>
    /// Rule whose target is a DTMMeshComponent; its references are keyed by ReferenceTags, and it
    /// caches the loaded template XML in m_templateXMLFragment so later rebuilds skip reading the
    /// template file.
    /// </summary>
    public class DTMMeshByDTMEntityTemplateRule : EnhancedRule
        {
        /// <summary>
        /// Pairs a template point with every template component whose definition contains that
        /// point; RemoveParentComponentDuplicateEntries later trims the component lists.
        /// </summary>
        private struct DepthPoint
            {
            public TemplatePoint TemplatePoint;
            public List<TemplateComponentDefinition> ParentComponents;
            }

        #region Constructors
        /// <summary>
        /// Parameterless constructor used only by Create; it sets up no references.
        /// </summary>
        protected DTMMeshByDTMEntityTemplateRule()
            {
            }

        internal static DTMMeshByDTMEntityTemplateRule Create()
            {
            return new DTMMeshByDTMEntityTemplateRule();
            }

        /// <summary>
        /// Registers this rule with the mesh component through SetRule before any reference is
        /// added.
        /// </summary>
        public DTMMeshByDTMEntityTemplateRule (CivilModel civModel, DTMMeshComponent meshComponent)
            : base ( civModel)
            {
            meshComponent.SetRule (this);
            }

        /// <summary>
        /// Full constructor: stores the mandatory design surface and, when given, the boundary,
        /// then builds the layer surfaces straight away.
        /// </summary>
        public DTMMeshByDTMEntityTemplateRule (CivilModel civModel, DTMMeshComponent meshComponent, DTMEntity designSurface, LinearEntity boundaryElement, OptionEntry<DTMClippingMethod> clippingMethod, string rdTemplate, IObjectTracker objectSpace, GeometricSpace geometrySpace) 
            : this(civModel, meshComponent)
            {
            AddMandatoryReferenceEntity ((uint) ReferenceTags.DTMEntity, designSurface);
            // The boundary and clipping method are kept only as a pair; if either is null, no
            // boundary is stored and m_boundaryClipMethod keeps its InternalToTheBoundary default.
            if (boundaryElement != null && clippingMethod != null)
                {
                AssignBoundaryElement (boundaryElement);
                m_boundaryClipMethod = clippingMethod;
                }
            m_templatePath = rdTemplate;
            ConstructTarget(objectSpace, geometrySpace);
            }
        /// <summary>
        /// Same as the full constructor with no boundary, so the terrain is used unclipped.
        /// </summary>
        public DTMMeshByDTMEntityTemplateRule (CivilModel civModel, DTMMeshComponent meshComponent, DTMEntity designSurface, string rdTemplate, IObjectTracker objectSpace, GeometricSpace geometrySpace)
            : this (civModel, meshComponent, designSurface, null, null, rdTemplate, objectSpace, geometrySpace)
            {
            }
        // Extracted so we can use this from Evaluate, too.
        private void ConstructTarget(IObjectTracker objectSpace, GeometricSpace geometricSpace)
            {
            // Clears boundary warnings from an earlier run, so the only boundary status left is
            // one added by ClipTerrainToTheClosedBoundary during this rebuild.
            RemoveObjectStatus ((uint) ErrorTags.BoundaryError);

            // Without a design surface, target, template path or spaces nothing is built; this
            // early return also leaves TemplateUpdate as it was.
            if (ReferenceDesignSurface == null || TargetMeshComponent == null || String.IsNullOrEmpty (m_templatePath) || null == objectSpace || null == geometricSpace)
                return;

            // Any exception from loading, parsing or building is swallowed here, and
            // TemplateUpdate is still cleared afterwards.
            try
                {
                string xmlFragment = GetXmlFragment();
                if (!string.IsNullOrEmpty (xmlFragment))
                    {
                    // An empty template element is reported as a missing template, with the
                    // template path in the message.
                    if (xmlFragment.ToLower() == "<template/>")
                        NotificationManager.OutputErrorMessage (string.Format (StringLocalizer.Instance.GetLocalizedString ("SurfaceTemplateNotFound"), m_templatePath));
                    else
                        {
                        Template template = new Template (xmlFragment, false);
                        TemplateDefinition templateDefinition = GetTemplateDefinitionFromFragment (xmlFragment, template);
                        // The fragment is cached only after it parses into a definition, so
                        // GetXmlFragment rereads the file next time if parsing failed.
                        if (templateDefinition != null)
                            {
                            m_templateXMLFragment = xmlFragment;
                            m_templateLibraryPath = template.LibraryPath;
                            CreateLayerSurfaces (objectSpace, geometricSpace, templateDefinition);
                            }
                        }
                    }
                }
            catch
                {
                }

            // just handled update so set our flag back
            TemplateUpdate = false;
            }
        #endregion  Constructors

        #region Methods

        #region Template

        /// <summary>
        /// Returns the cached fragment when there is one. Otherwise it reads the template at
        /// m_templatePath and records whether it is imperial, converting imperial XML through
        /// RDManager before returning it.
        /// </summary>
        private string GetXmlFragment()
            {
            string xml = string.Empty;
            // The cache is empty at first and after SetNewTemplateName, which forces a fresh read
            // of the template file.
            if (string.IsNullOrEmpty (m_templateXMLFragment))
                {
                bool isImperial = false;
                xml = TemplateHelpers.GetTemplateXml (m_templatePath, ref isImperial);

                m_templateIsImperial = isImperial;
                if (m_templateIsImperial)
                    xml = RDManager.Instance.ConvertTemplate (xml, true);
                }
            else
                xml = m_templateXMLFragment;
            return xml;
            }

        /// <summary>
        /// Parses the fragment into an XML document and builds the template definition from its
        /// root element; malformed XML makes LoadXml throw, which ConstructTarget's catch absorbs.
        /// </summary>
        private TemplateDefinition GetTemplateDefinitionFromFragment (string xmlFragment, Template template)
            {
            System.Xml.XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml (xmlFragment);
            var xmlElement = xmlDoc.DocumentElement;
            return TemplateHelpers.GetTemplateDefinitionFromXML (xmlElement, false);
            }

        /// <summary>
        /// Two passes. The first turns every origin depth stack of the template into parallel
        /// per-layer lists that grow together, so index i in each list describes the same layer.
        /// The second builds the polyfaces and entities from those lists.
        /// </summary>
        private void CreateLayerSurfaces (IObjectTracker objectSpace, GeometricSpace geometricSpace, TemplateDefinition templateDef)
            {
            List<double> templateLayerDepths = new List<double>();
            List<string> templateLayerPointsFeatureNames = new List<string>();
            List<string> templateLayerPointsNames = new List<string>();
            List<ObjectSettings> templateLayerPointsOS = new List<ObjectSettings>();


            List<string> names = new List<string>();

            // Existing surfaces are read before anything is deleted or renamed, so later steps can
            // reuse them by index.
            IList<MeshSurfaceEntity> surfaceEntities = TargetMeshComponent.GetMeshSurfaceEntities();
            //need to start with the same number of layers we had before so we can reuse any existing ones that are supposed to remain
            List<MeshElement> backgroundSurfaces = new List<MeshElement>();
            for (int index = 0; index < surfaceEntities.Count; index++)
                {
                if (surfaceEntities[index] != null)
                    backgroundSurfaces.Add (surfaceEntities[index].Surface);
                }


            // first pass, build the depths
            List<List<TemplatePoint>> allDepths = templateDef.GetOriginDepths();
            // Each origin stack is processed on its own, but all stacks append to the same lists,
            // so the layers of every stack form one continuous sequence.
            foreach (List<TemplatePoint> depthList in allDepths)
                {
                List<DepthPoint> myPointsList = new List<DepthPoint>();
                CreateModifiedPointList (myPointsList, depthList, templateDef);

                RemoveParentComponentDuplicateEntries (myPointsList);

                // Only points that still have a parent component after de-duplication add a layer.
                AddAllDepthsFromModifiedPointList (objectSpace, geometricSpace, myPointsList, templateLayerDepths, templateLayerPointsNames, templateLayerPointsFeatureNames, names, templateLayerPointsOS);

                }

            // second pass, build the mesh
            if (templateLayerDepths.Count > 0)
                {
                List<double> calculatedVolumes = new List<double>();

                //now we have calculated the depths for all top layers, create the surfaces
                DTM designSurfaceDtm = ReferenceDesignSurface.DTM;
                // Overwrites designSurfaceDtm with either the design surface's DTM or a clipped
                // clone of it.
                ClipTerrainToTheClosedBoundary (ref designSurfaceDtm);
                objectSpace.GetObjectKey (geometricSpace.GeometricModel.ThreeDSpace);

                // Returns one polyface per entry of templateLayerDepths and fills
                // calculatedVolumes.
                List<PolyfaceHeader> surfacePolyfaces = Bentley.RalmeNo.TerrainModel.CivilDTM.CreateLayerPolyfaces (designSurfaceDtm, templateLayerDepths, calculatedVolumes);

                // Order matters: old surfaces are deleted (on template change) or renamed to dummy
                // names (otherwise) before ProcessMeshSurfaceEntities assigns the component names,
                // and all old 3D lines are removed because they are recreated for each layer.
                DeleteExistingSurfaceEntities (objectSpace, surfaceEntities);

                DeleteExistingLinear3dEntities (objectSpace);

                AssignDummyNamesToSurfaces (surfaceEntities);

                ProcessMeshSurfaceEntities (objectSpace, geometricSpace, names, templateLayerPointsFeatureNames, surfacePolyfaces, surfaceEntities, calculatedVolumes, templateLayerDepths, templateLayerPointsOS, designSurfaceDtm);
                }
            return;
            }

        /// <summary>
        /// Builds one DepthPoint per template point, testing every component of the definition for
        /// that point; a point in no component gets an empty parent list.
        /// </summary>
        private void CreateModifiedPointList (List<DepthPoint> myPointsList, List<TemplatePoint> templatePoints, TemplateDefinition templateDef)
            {
            foreach (TemplatePoint pt in templatePoints)
                {
                List<TemplateComponentDefinition> parentComponents = new List<TemplateComponentDefinition>();
                foreach (TemplateComponentDefinition componentDef in templateDef.TemplateComponentDefinitions)
                    {
                    if (componentDef.HasPoint (pt))
                        {
                        parentComponents.Add (componentDef);
                        }
                    }
                DepthPoint dp = new DepthPoint();
                dp.TemplatePoint = pt;
                dp.ParentComponents = parentComponents;

                myPointsList.Add (dp);
                }
            }

        /// <summary>
        /// For each point with more than one parent, drops any parent that also appears as a parent
        /// of a later point, so a shared component counts only for the later point. Example: A has
        /// {C1, C2} and a later B has {C2}, so A keeps {C1}. If every parent of A recurs later, A
        /// ends with none and adds no layer.
        /// </summary>
        private void RemoveParentComponentDuplicateEntries (List<DepthPoint> myPointsList)
            {
            for (int index = 0; index < myPointsList.Count; index++)
                {
                // DepthPoint is a struct, but ParentComponents is a reference to a list, so
                // removing through this copy changes the list held in myPointsList.
                DepthPoint dp = myPointsList[index];
                if (dp.ParentComponents.Count > 1)
                    {
                    // remove duplicate entries

                    for (int i = dp.ParentComponents.Count - 1; i >= 0; i--)
                        {
                        TemplateComponentDefinition component = dp.ParentComponents[i];
                        for (int j = index + 1; j < myPointsList.Count; j++)
                            {

                            if (myPointsList[j].ParentComponents.Contains (component))
                                {
                                dp.ParentComponents.Remove (component);
                                break;
                                }
                            }
                        }
                    }
                }
            }
        /// <summary>
        /// Looks up the long object-settings name for a short name of the given settings type and
        /// falls back to the short name unchanged when the lookup fails.
        /// </summary>
        private string GetLongFeatureNameFromShortFeatureName (IObjectTracker objectSpace, CivilModel civilModel, string name, Type type)
            {
            string longName = string.Empty;
            if (ContentManagementModel.ContentManagementModel.TryGetObjectSettingsLongNameFromShortName (objectSpace, civilModel, name, type, out longName))
                {
                return longName;
                }
            return name;
            }

        private string GetMeshLongFeatureNameFromShortFeatureName (IObjectTracker objectSpace, CivilModel civilModel, string name)
            {
            return GetLongFeatureNameFromShortFeatureName (objectSpace, civilModel, name, typeof (GeometryModel.ContentManagement.MeshObjectSettings));
            }

        private string GetLinearLongFeatureNameFromShortFeatureName (IObjectTracker objectSpace, CivilModel civilModel, string name)
            {
            return GetLongFeatureNameFromShortFeatureName (objectSpace, civilModel, name, typeof (GeometryModel.ContentManagement.LinearObjectSettings));
            }

        /// <summary>
        /// Adds one entry per qualifying point to each of the five lists. The first parent
        /// component supplies the mesh feature and the display name, and the point's style supplies
        /// the linear feature.
        /// </summary>
        private void AddAllDepthsFromModifiedPointList (IObjectTracker objectSpace, GeometricSpace geometricSpace, List<DepthPoint> myPointsList, List<double> layerDepths, List<string> pointNames, List<string> featureNames, List<string> names, List<ObjectSettings> pointFeatures)
            {
            foreach (DepthPoint point in myPointsList)
                {
                if (point.ParentComponents.Count > 0)
                    {
                    TemplateComponentDefinition component = point.ParentComponents[0];
                    string longFeatureName = GetMeshLongFeatureNameFromShortFeatureName (objectSpace, geometricSpace.GeometricModel.CivilModel, component.MaterialName);
                    string longFeatureName2 = GetLinearLongFeatureNameFromShortFeatureName (objectSpace, geometricSpace.GeometricModel.CivilModel, point.TemplatePoint.StyleName);
                    // Stored depth is the negated vertical offset, so an offset of -0.15 gives a
                    // depth of 0.15.
                    layerDepths.Add (-point.TemplatePoint.GetVerticalOffset);
                    pointNames.Add (point.TemplatePoint.Name);
                    featureNames.Add (longFeatureName);
                    //make sure to use old names for display even if they are different from the new ones
                    names.Add (component.ComponentName);
                    ObjectSettings pointFeature;
                    // A point style with no matching settings still adds null, keeping
                    // pointFeatures aligned with layerDepths by index.
                    if (!ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName (objectSpace, geometricSpace.GeometricModel.CivilModel, longFeatureName2, out pointFeature))
                        {
                        pointFeature = null;
                        }
                    pointFeatures.Add (pointFeature);
                    }
                }
            }

        #endregion  Template


        /// <summary>
        /// Only a boundary whose plan geometry starts and ends at nearly the same point counts as
        /// closed and is clipped against. An open boundary adds a BoundaryNotClosed warning, and a
        /// failing clip adds BoundaryClippingFailed; in both cases the boundary is ignored.
        /// </summary>
        private void ClipTerrainToTheClosedBoundary (ref DTM dtm)
            {
            // The incoming value is replaced unconditionally, so the caller always gets either the
            // design surface's DTM or a clipped copy.
            dtm = ReferenceDesignSurface.DTM;

            LinearEntity boundaryElement = BoundaryReference;
            if (boundaryElement != null)
                {
                LinearElement linearElement = boundaryElement.PlanGeometry;
                if (linearElement != null)
                    {
                    if (ComparisonHelpers.PointsNearEqual (linearElement.StartPoint.Coordinates, linearElement.EndPoint.Coordinates))
                        {
                        // Only the first point array returned for the element is used as the clip
                        // polygon.
                        List<DPoint3d[]> dtmPoints = DTMEntityByElementsRule.GetElementPoints (linearElement);
                        if (dtmPoints != null)
                            {
                            try
                                {
                                // Clipping and triangulation act on the object returned by Clone,
                                // not on the design surface's own DTM.
                                dtm = dtm.Clone();
                                dtm.Clip (dtmPoints[0], m_boundaryClipMethod.Value);
                                dtm.Triangulate(); // Recalculate convex hull after clearing points.
                                }
                            catch
                                {
                                AddObjectStatus ("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Warning, (uint) ErrorTags.BoundaryError, "DTMMeshByDTMEntityTemplateRule", StringLocalizer.Instance.GetLocalizedString ("BoundaryClippingFailed"), StringLocalizer.Instance.GetLocalizedString ("BoundaryIgnored"));
                                // After a failed clip the unclipped design surface DTM is used, so
                                // layers are still built.
                                dtm = ReferenceDesignSurface.DTM;
                                }
                            }
                        }
                    else
                        AddObjectStatus ("TERRAINMODEL", ObjectStatusCategory.ObjectStatusCategoryType.Warning, (uint) ErrorTags.BoundaryError, "DTMMeshByDTMEntityTemplateRule", StringLocalizer.Instance.GetLocalizedString ("BoundaryNotClosed"), StringLocalizer.Instance.GetLocalizedString ("BoundaryIgnored"));
                    }
                }
            }

        /// <summary>
        /// Deletes all existing surface entities only when the template has changed; otherwise they
        /// are kept for reuse.
        /// </summary>
        private void DeleteExistingSurfaceEntities (IObjectTracker objectSpace, IList<MeshSurfaceEntity> surfaceEntities)
            {
            // remove the previously created layer surfaces created if necessary
            if (TemplateUpdate)
                {
                // delete any existing surface entities
                for (int j = surfaceEntities.Count; j > 0; j--)
                    {
                    if (surfaceEntities[j - 1] != null)
                        {
                        MeshSurfaceEntity entity = surfaceEntities[j - 1];
                        surfaceEntities.RemoveAt (j - 1);
                        objectSpace.MarkForDeletion (entity);
                        objectSpace.PersistChanges (entity);
                        }
                    }
                }
            }

        /// <summary>
        /// Always deletes every existing 3D linear entity of the target, backwards for the same
        /// index reason, since each rebuild creates them again.
        /// </summary>
        private void DeleteExistingLinear3dEntities (IObjectTracker objectSpace)
            {
            IList<LinearEntity3d> linear3ds = TargetMeshComponent.GetLinear3dEntities();
            for (int j = linear3ds.Count; j > 0; j--)
                {
                if (linear3ds[j - 1] != null)
                    {
                    LinearEntity3d entity = linear3ds[j - 1];
                    linear3ds.RemoveAt (j - 1);
                    objectSpace.MarkForDeletion (entity);
                    objectSpace.PersistChanges(entity);
                    }
                }
            }

        /// <summary>
        /// Applies only when surfaces are being reused. Giving each surface a fresh dummy name
        /// first means that when reused surfaces take their component names, a name still held by
        /// another old surface does not block the rename; for example, two layers that swap names.
        /// </summary>
        private void AssignDummyNamesToSurfaces (IList<MeshSurfaceEntity> surfaceEntities)
            {
            // rename surface entity name to a temp name not currently used that we can use to avoid renaming conflicts later.
            if (!TemplateUpdate)
                {
                for (int j = 0; j < surfaceEntities.Count; j++)
                    {
                    MeshSurfaceEntity surface = surfaceEntities[j];
                    if (surface != null)
                        {
                        string suggestedName = TargetMeshComponent.SurfaceEntityNameSet.GetNextAvailableName ("DummyName", string.Empty);
                        TargetMeshComponent.SurfaceEntityNameSet.Rename (surface.Name, suggestedName);
                        }
                    }
                }
            }

        /// <summary>
        /// Pairs the nth polyface with the nth entry of the name, feature, depth and point-feature
        /// lists. It reuses the surface entity at the same index when the template is unchanged and
        /// one exists there, and creates a new entity in every other case.
        /// </summary>
        private void ProcessMeshSurfaceEntities (IObjectTracker objectSpace, GeometricSpace geometricSpace, List<string> names, List<string> featureNames, List<PolyfaceHeader> surfacePolyfaces, IList<MeshSurfaceEntity> surfaceEntities, List<double> calculatedVolumes, List<double> layerDepths, List<ObjectSettings> pointFeatures, DTM dtm)
            {
            int count = 0;
            foreach (PolyfaceHeader polyface in surfacePolyfaces)
                {
                ObjectSettings objectSettings;
                // A feature name with no matching settings leaves the layer with null settings
                // rather than failing.
                if (!ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName (objectSpace, geometricSpace.GeometricModel.CivilModel, featureNames[count], out objectSettings))
                    {
                    objectSettings = null;
                    }
                if (!TemplateUpdate && count < surfaceEntities.Count && surfaceEntities[count] != null)
                    UseExistingMeshSurfaceEntityReference(objectSpace, names, objectSettings, surfaceEntities, new MeshElement (polyface), count, calculatedVolumes, layerDepths, pointFeatures, dtm);
                else
                    CreateNewMeshSurfaceEntityReference(objectSpace, names, objectSettings, new MeshElement (polyface), count, calculatedVolumes, layerDepths, pointFeatures, dtm);
                count++;
                }
            }

        /// <summary>
        /// Updates a reused surface in place with the new depth, geometry and settings, then
        /// renames it from its dummy name to the next free name based on the component name.
        /// </summary>
        private void UseExistingMeshSurfaceEntityReference(IObjectTracker objectSpace, List<string> names, ObjectSettings objectSettings, IList<MeshSurfaceEntity> surfaceEntities, MeshElement dataHolder, int index, List<double> calculatedVolumes, List<double> layerDepths, List<ObjectSettings> pointFeatures, DTM dtm)
            {
            MeshSurfaceEntity meshSurfaceEntity = surfaceEntities[index];

            meshSurfaceEntity.IsSubSurface = true; // template names are subsurfaces
            meshSurfaceEntity.Depth = layerDepths[index];
            meshSurfaceEntity.AssignGeometry (dataHolder);
            meshSurfaceEntity.ObjectSettings = objectSettings; // update features

            string uniqueName = TargetMeshComponent.SurfaceEntityNameSet.GetNextAvailableName (names[index], string.Empty);
            TargetMeshComponent.SurfaceEntityNameSet.Rename (meshSurfaceEntity.Name, uniqueName);

            SurfaceTemplateObjectSettings surfaceTemplateObjectSettings = null;
            // 3D lines are created only when the target's surface-template settings exist and
            // enable ThreeDLinearFeaturesDisplay.
            if (TargetMeshComponent.ObjectSettings != null && TargetMeshComponent.ObjectSettings.TryGetApplicationObjectSettings (out surfaceTemplateObjectSettings))
                {
                if (surfaceTemplateObjectSettings.ThreeDLinearFeaturesDisplay)
                    {
                    CreateLinearEntitiesForSurfaceEntity (objectSpace, dtm, meshSurfaceEntity, layerDepths, pointFeatures, index);
                    }
                }

            // Changes are persisted only when a tracker is supplied.
            if (objectSpace != null)
                {
                objectSpace.PersistChanges(meshSurfaceEntity);
                objectSpace.PersistChanges(TargetMeshComponent);
                }
            }

        /// <summary>
        /// Creates a new featurized mesh surface through the target's factory, using the layer's
        /// settings and item types; when no settings were found, null settings and null item-type
        /// info are passed.
        /// </summary>
        private void CreateNewMeshSurfaceEntityReference(IObjectTracker objectSpace, List<string> names, ObjectSettings objectSettings, MeshElement dataHolder, int index, List<double> calculatedVolumes, List<double> layerDepths, List<ObjectSettings> pointFeatures, DTM dtm)
            {
            DefaultFeatureFactory factory = new DefaultFeatureFactory();
            factory.ObjectSettings = objectSettings;
            factory.SetItemTypesFromInfo(objectSettings?.ExtractItemTypeInfo(), StringLocalizer.Instance);

            // The name is made unique within the target's surface name set, so repeated component
            // names get distinct names.
            string uniqueName = TargetMeshComponent.SurfaceEntityNameSet.GetNextAvailableName (names[index], string.Empty);

            // When the factory returns null, nothing is added or persisted for this layer.
            SurfaceEntity surface = TargetMeshComponent.GetFeaturizedMeshSurfaceEntityFactory (uniqueName, factory).CreateMeshSurfaceEntity (dataHolder);
            if ((null != surface))
                {
                MeshSurfaceEntity meshSurfaceEntity = surface as MeshSurfaceEntity;

                meshSurfaceEntity.IsSubSurface = true; // template names are subsurfaces
                meshSurfaceEntity.Depth = layerDepths[index];
                meshSurfaceEntity.GetTemplateProperties().TopMesh = index == 0; //MTT won't always be the first layer, can be any depth above it
                meshSurfaceEntity.GetTemplateProperties().BottomMesh = index == (layerDepths.Count - 1); //BOT won't always be the last layer, could be a depth before it
                meshSurfaceEntity.IsClosed = true;

                // The surface is added to the target before its 3D lines are created.
                TargetMeshComponent.AddMeshSurface (meshSurfaceEntity);
                SurfaceTemplateObjectSettings surfaceTemplateObjectSettings = null;
                if (TargetMeshComponent.ObjectSettings != null && TargetMeshComponent.ObjectSettings.TryGetApplicationObjectSettings (out surfaceTemplateObjectSettings))
                    {
                    if (surfaceTemplateObjectSettings.ThreeDLinearFeaturesDisplay)
                        {
                        CreateLinearEntitiesForSurfaceEntity (objectSpace, dtm, meshSurfaceEntity, layerDepths, pointFeatures, index);
                        }
                    }

                if (objectSpace != null)
                    {
                    objectSpace.PersistChanges(surface);
                    objectSpace.PersistChanges(TargetMeshComponent);
                    }
                }
            }

        /// <summary>
        /// Browses the terrain for seven linear feature types with the same handler and argument;
        /// every feature found becomes one 3D linear entity for this layer.
        /// </summary>
        private void CreateLinearEntitiesForSurfaceEntity(IObjectTracker objectSpace, DTM dtm, MeshSurfaceEntity entity, List<double> layerDepths, List<ObjectSettings> pointFeatures, int index)
            {
            LinearElementHandlerArg arg = new LinearElementHandlerArg();
            arg.objectSpace= objectSpace;
            arg.meshSurfaceEntity= entity;
            arg.layerDepths = layerDepths;
            arg.pointFeatures = pointFeatures;
            arg.index= index;
            LinearFeaturesBrowsingCriteria criteria = new LinearFeaturesBrowsingCriteria();
            dtm.BrowseLinearFeatures (criteria, DTMFeatureType.Breakline,
                                        LinearElementHandler, arg);
            dtm.BrowseLinearFeatures (criteria, DTMFeatureType.Region,
                                        LinearElementHandler, arg);
            dtm.BrowseLinearFeatures (criteria, DTMFeatureType.BreakVoid,
                                        LinearElementHandler, arg);
            dtm.BrowseLinearFeatures (criteria, DTMFeatureType.HoleLine,
                                        LinearElementHandler, arg);
            dtm.BrowseLinearFeatures (criteria, DTMFeatureType.VoidLine,
                                        LinearElementHandler, arg);
            dtm.BrowseLinearFeatures (criteria, DTMFeatureType.HullLine,
                                        LinearElementHandler, arg);
            dtm.BrowseLinearFeatures (criteria, DTMFeatureType.SlopeToe,
                                        LinearElementHandler, arg);
      
            }

        /// <summary>
        /// Browse callback: lowers each feature point by the sum of the depths from layer 0 through
        /// this layer. With layerDepths {0.1, 0.2, 0.3} and index 1 the drop is 0.3. It then
        /// creates a 3D linear entity from the lowered points and returns true after each feature.
        /// </summary>
        private bool LinearElementHandler(DTMFeatureInfo featureInfo, object oArg)
            {
            LinearElementHandlerArg arg = oArg as LinearElementHandlerArg;

            DPoint3d[] featurePoints = featureInfo.Points;
            double currentDepth =0.0;
            for (int j= 0; j < arg.index + 1; j++)
                {
                currentDepth += arg.layerDepths[j];
                }
            // Adjusts the Z of each element of the array read from featureInfo.Points before the
            // line string is built from it.
            for (int i = 0; i < featurePoints.Length; i++)
                {
                featurePoints[i].Z -= currentDepth;
                }
            LineString3d linestring = new LineString3d (featurePoints);
            // Line names are based on the layer surface's name and made unique within the target's
            // linear name set.
            string uniqueName = TargetMeshComponent.LinearEntityNameSet.GetNextAvailableName (arg.meshSurfaceEntity.Name, string.Empty); 
            DefaultFeatureFactory factory = new DefaultFeatureFactory();
            // Uses the point feature stored for this layer, which may be null when its style had
            // no matching settings.
            factory.ObjectSettings = arg.pointFeatures[arg.index];
            factory.SetItemTypesFromInfo (arg.pointFeatures[arg.index]?.ExtractItemTypeInfo(), StringLocalizer.Instance);
            LinearEntity3d entity3d = TargetMeshComponent.GetFeaturizedLinearEntity3dFactory (uniqueName, factory).CreateLinearEntity3d (linestring);
            entity3d.GetTemplateProperties().TopMesh = arg.index == 0;
            entity3d.GetTemplateProperties().BottomMesh = arg.index == (arg.layerDepths.Count - 1);
            TargetMeshComponent.AddLinear3d (entity3d);

            if (arg.objectSpace != null)
                {
                arg.objectSpace.PersistChanges (entity3d);
                }
            return true;
            }

        #region Persistance Accessors
        /// <summary>
        /// Boundary reference, stored under ReferenceTags.Boundary; null when none is assigned.
        /// </summary>
        public LinearEntity BoundaryReference { get { return GetReferenceEntity<LinearEntity>((uint) ReferenceTags.Boundary); } }
        /// <summary>
        /// Sets the design surface only when none is stored yet; a later call does not replace it.
        /// </summary>
        public void AssignReferenceDesignSurface (DTMEntity designSurface)
            {
            if (ReferenceDesignSurface == null)
                AddMandatoryReferenceEntity ((uint) ReferenceTags.DTMEntity, designSurface);
            }

        /// <summary>
        /// Assigns a boundary only once. A 3D element with a parent 2D plan entity stores that
        /// parent; a 3D element without one stores itself; a 2D plan entity stores itself; any
        /// other type stores nothing.
        /// </summary>
        public void AssignBoundaryElement (LinearEntity boundaryElement)
            {
            if (BoundaryReference == null && boundaryElement != null)
                {
                //if it's 3d we need to use its parent 2d!!!!

                LinearEntity3d linear3d = boundaryElement as LinearEntity3d;
                LinearEntity2dInPlan inPlan2d = boundaryElement as LinearEntity2dInPlan;
                if (linear3d != null)
                    {
                    if (linear3d.ParentActiveLinearEntity2dInPlan == null)
                        AddNotMandatoryReferenceEntity ((uint) ReferenceTags.Boundary, linear3d, false);
                    else
                        inPlan2d = linear3d.ParentActiveLinearEntity2dInPlan;
                    }
                if (inPlan2d != null)
                    AddNotMandatoryReferenceEntity ((uint) ReferenceTags.Boundary, inPlan2d, false);
                }
            }
        public DTMEntity ReferenceDesignSurface { get { return GetReferenceEntity<DTMEntity>((uint) ReferenceTags.DTMEntity); } }

        public string TemplateName
            {
            get
                {
                return m_templatePath;
                }
            internal set
                {
                m_templatePath = value;
                }
            }

        /// <summary>
        /// A real name change sets the update flag, clears the cached XML and resets the imperial
        /// flag, so the next ConstructTarget reloads the template and deletes the old surfaces
        /// instead of reusing them.
        /// </summary>
        public void SetNewTemplateName(string templateName)
            {
            if (templateName != m_templatePath)
                {
                m_templateUpdate = true;
                m_templatePath = templateName;
                m_templateXMLFragment = string.Empty;
                m_templateIsImperial = false;
                }
            }

        /// <summary>
        /// Prefers the object set through TargetDTMMeshComponentHolder and falls back to the target
        /// entity stored under ReferenceTags.DTMMeshComponent.
        /// </summary>
        public DTMMeshComponent TargetMeshComponent
            {
            get
                {
                if (m_targetDTMMeshComponentHolder.ObjectReference == null)
                    {
                    return GetTargetEntity<DTMMeshComponent>((uint) ReferenceTags.DTMMeshComponent);
                    }
                else
                    {
                    return m_targetDTMMeshComponentHolder.ObjectReference as DTMMeshComponent;
                    }
                }
            }
        #endregion Persistance Accessors

        #region Impact Assessors
        // We can't even ask for "every change event in the model" because of our hacky dependency monitoring on linear entities and named value collections, so we will just accept them for impact, and always refresh.
        protected override bool HasImpact(Bentley.RalmeNo.Objects.ObjectChangeInfo changeInfo)
            {
            return true;
            }

        /// <summary>
        /// Declares the target component and each of its mesh surfaces as modified; nothing is
        /// yielded when there is no target.
        /// </summary>
        protected override IEnumerable<RuleImpactOnTarget> GetTargetChangesInternal()
            {
            if (null != TargetMeshComponent)
                {
                yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Modified, TargetMeshComponent, false, false);
                foreach (MeshSurfaceEntity meshSurface in TargetMeshComponent.GetMeshSurfaceEntities())
                    yield return new RuleImpactOnTarget(Bentley.EC.Persistence.ChangeSetElementState.Modified, meshSurface, false, false);
                }
            }
        #endregion Impact Assessors

        #region Runtime
        /// <summary>
        /// Only Modified events are checked. The first one that is either this rule or the
        /// DTMEntity equal to ReferenceDesignSurface triggers one rebuild and ends the loop; every
        /// path returns Accepted.
        /// </summary>
        protected override RuleEvaluationReport Evaluate (IObjectTracker objectSpace, IEnumerable<ObjectChangeInfo> changeEvents, DependencyCycleInfo info)
            {
            foreach(ObjectChangeInfo info2 in changeEvents)
                {
                //look for a change to the design surface or boundary, since taht means we just changed what is now an overriden change

                if ( info2.Action == Bentley.EC.Persistence.ChangeSetElementState.Modified )
                    {
                    object cl = info2.CLRObject;
                    DTMEntity surface = cl as DTMEntity;
                    DTMMeshByDTMEntityTemplateRule rule = cl as DTMMeshByDTMEntityTemplateRule;
                    if (surface != null || rule != null)
                        {
                        bool constructTarget = false;
                        if (surface != null && surface == ReferenceDesignSurface)
                            constructTarget = true;
                        else if (rule != null && rule == this)
                            constructTarget = true;

                        if (! constructTarget)
                            continue;

                        // If we changed something that we change, ignore that and make our changes.
                        ConstructTarget(objectSpace, TargetMeshComponent.GeometricSpace);
                        return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
                        }
                    }
                }
            return new RuleEvaluationReport(RuleProcessingStatus.Accepted);
            }
        /// <summary>
        /// Status id used both to add boundary warnings and to clear them at the start of
        /// ConstructTarget.
        /// </summary>
        private enum ErrorTags
            {
            BoundaryError = 100
            }
        /// <summary>
        /// Keys under which the rule stores its design surface, target component and boundary
        /// references.
        /// </summary>
        private enum ReferenceTags
            {
            DTMEntity = 1,
            DTMMeshComponent = 2,
            Boundary = 3
            }

        #region Object Runtime Data and Accessors
        /// <summary>
        /// True after SetNewTemplateName changes the template; ConstructTarget clears it once a
        /// rebuild has run.
        /// </summary>
        public bool TemplateUpdate
            {
            get { return m_templateUpdate; }
            set { m_templateUpdate = value; }
            }

        /// <summary>
        /// Cached template XML; setting it to a non-empty value makes GetXmlFragment skip reading
        /// the template file.
        /// </summary>
        public string TemplateXMLFragment
            {
            get
                {
                return m_templateXMLFragment;
                }
            set
                {
                m_templateXMLFragment = value;
                }
            }

        public string TemplateLibraryPath
            {
            get
                {
                return m_templateLibraryPath;
                }
            internal set
                {
                m_templateLibraryPath = value;
                }
            }

        public bool TemplateIsImperial
            {
            get
                {
                return m_templateIsImperial;
                }
            set
                {
                m_templateIsImperial = value;
                }
            }
        /// <summary>
        /// Evaluation mode is always Immediate.
        /// </summary>
        public override EvaluationMode EvaluationMode 
            { 
            get { return EvaluationMode.Immediate; } 
            }

        #endregion Object Runtime Data and Accessors
        #endregion Runtime

   
        #region Internal Member

        internal IObjectHolder TargetDTMMeshComponentHolder { get { return m_targetDTMMeshComponentHolder; } set { m_targetDTMMeshComponentHolder = value; } }
        #endregion Internal Member

        #endregion Methods

        #region Member
        bool m_templateUpdate = false;
        bool m_templateIsImperial = false;
        string m_templatePath = string.Empty;
        string m_templateXMLFragment = string.Empty;
        string m_templateLibraryPath = string.Empty;
        IObjectHolder m_targetDTMMeshComponentHolder = new Objects.ObjectHolder();

        /// <summary>
        /// Clipping method used when no method was passed to the constructor.
        /// </summary>
        OptionEntry<DTMClippingMethod> m_boundaryClipMethod = new OptionEntry<DTMClippingMethod> (DTMClippingMethod.InternalToTheBoundary);
        #endregion

 
        /// <summary>
        /// Logs an entry when either the design surface or the target component reference is
        /// missing.
        /// </summary>
        protected override void CheckIntegrity(ModelIntegrityReport report)
            {

            if (this.ReferenceDesignSurface == null)
                report.AddLog(true, this, " : Missing ReferenceDesignSurface.");

            if (this.TargetMeshComponent == null)
                report.AddLog(true, this, " : Missing TargetMeshComponent.");

            }


        /// <summary>
        /// Carries the per-layer context into LinearElementHandler, which receives only the feature
        /// info and one object argument.
        /// </summary>
        private class LinearElementHandlerArg
            {
            public IObjectTracker objectSpace;
            public MeshSurfaceEntity meshSurfaceEntity;
            public List<double> layerDepths;
            public List<ObjectSettings> pointFeatures;
            public int index;
            }
        }
    }
