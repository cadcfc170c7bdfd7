/*
 * Turns terrain-model (DTM) features into geometry-model entities: linear entities, point entities
 * and point groups, all created inside an isolated object space that is held in transient and bulk
 * mode. Features arrive in one of two ways. Either a provider invokes the callback registered in
 * Initialise, or ScanDTM browses the DTM when no callback could be registered. Both routes use
 * CreateAction to classify a feature and PerformAction to build it. Points are reprojected to the
 * target GCS and scaled by the file units unless transforms are ignored. After enough entities or
 * point-group packs, the object space is persisted and swapped for a fresh isolated one;
 * ImportCompleted must run last to persist and close the transaction.
 */
using System;
using System.Collections.Generic;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.TerrainModel.ImportExport;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.GeoCoordinatesNET;
using Bentley.RalmeNo.CadSystem;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.Elements;
using System.Runtime.InteropServices;

namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Dispose is also called partway through an import, when the factory rolls over to a new
    /// object space, so calling it does not by itself mean the factory is finished.
    /// </summary>
    internal class DTMLinearFeatureFactory
    {
        #region Factory Actions
        /// <summary>
        /// Isolated copy of the caller's object space. It is replaced on every rollover and is
        /// disposed and set to null by ImportCompleted, after which no method that touches it can
        /// run.
        /// </summary>
        private IObjectSpace m_objectSpace;
        private DefaultFeatureFactory m_featureFactory;

        /// <summary>
        /// Stays true until a provider accepts the feature callback; ScanDTM does nothing once this
        /// is false.
        /// </summary>
        private bool m_scanRequired = true;

        private GeometricModel m_geoModel;
        private PlanSpace m_planSpace;
        private CivilModel m_civilModel;

        /// <summary>
        /// Maps each DTMFeatureType value to its localized name. ImportExportFeatureCallback also
        /// uses its keys as the set of accepted feature types.
        /// </summary>
        private Dictionary<DTMFeatureType, string> m_defaultFeatureNames = new Dictionary<DTMFeatureType, string>();

        private const double METERS_TO_METERS = 1.0;
        /// <summary>
        /// Uniform scale factor applied about the origin; the value 1.0 skips scaling entirely.
        /// </summary>
        private double m_fileUnits = METERS_TO_METERS;
        private DTMGeographicCoordinateSystem m_coordinateSystems = null;

        private ProgressController m_progressController;

        /// <summary>
        /// ScanDTM sets this while browsing, so scanned DTM points are used without reprojection or
        /// scaling.
        /// </summary>
        private bool m_ignoreTranforms = false;

        private bool m_cancelled;

        /// <summary>
        /// Counts point and linear entities created since the last rollover; point groups are not
        /// counted.
        /// </summary>
        private int m_entityPackCount = 0;

        // increase this number to allow more entities added before stopping to write out data
        // this is a memory based value so increasing it may cause performance, or other, issues
        private const int MAXENTITYPACKCOUNT = 50000;
        /// <summary>
        /// Largest number of points placed in one point group. For example, 60000 points become
        /// groups of 25000, 25000 and 10000.
        /// </summary>
        private const int MAXPOINTPACKCOUNT = 25000;

        private bool m_includeSpotLevels;
        private bool m_nameFeatures;
        private BaseGCS m_targetGCS = null;

        private DTMImportExportProvider m_provider = null;

        /// <summary>
        /// Caches object-settings lookups by definition name. A failed lookup is stored as null, so
        /// a name that was not found is not queried again.
        /// </summary>
        private Dictionary<string, ObjectSettings> m_objectSettingsMap = new Dictionary<string, ObjectSettings>();

        private DTMLinearFeatureFactory()
        {
        }

        /// <summary>
        /// The isolated space must be taken before SetUpModels, because the models are read from
        /// it.
        /// </summary>
        public DTMLinearFeatureFactory(IObjectSpace objectSpace, BaseGCS targetGCS)
        {
            m_objectSpace = objectSpace.GetIsolated();
            m_targetGCS = targetGCS;

            m_featureFactory = new DefaultFeatureFactory();

            GetDefaultFeatureNames();

            SetUpModels();
        }

        /// <summary>
        /// When the provider can push features, this registers the callback and turns off scanning.
        /// It then suspends dependency processing and starts transient and bulk mode, which stay
        /// active until ImportCompleted. Call it before any feature is added.
        /// </summary>
        public void Initialise(DTMImportExportProvider provider, bool includeSpotLevels, bool nameFeatures, ProgressController progressCallback, DTMGeographicCoordinateSystem coordinateSystems, double fileUnits)
        {
            m_progressController = progressCallback;
            m_coordinateSystems = coordinateSystems;
            m_fileUnits = fileUnits;

            m_includeSpotLevels = includeSpotLevels;
            m_nameFeatures = nameFeatures;

            m_provider = provider;

            if (null != provider && provider.CanProvideFeatureCallback)
            {
                // need to clear the old callback before we add new one in
                provider.SetFeatureCallback(null);

                DTMImportExportFeatureDelegate callback = new DTMImportExportFeatureDelegate(ImportExportFeatureCallback);
                provider.SetFeatureCallback(callback);

                m_scanRequired = false;
            }

            // These modes are undone in reverse order by ImportCompleted: bulk and transient data
            // are persisted, then dependency processing resumes.
            m_objectSpace.SuspendDependencyProcessing();
            m_objectSpace.StartTransientMode();
            m_objectSpace.StartBulkMode();

            m_entityPackCount = 0;
        }

        /// <summary>
        /// Persists bulk data first, then transients, resumes dependency processing, closes the
        /// transaction and disposes the object space. The provider's callback is cleared so it no
        /// longer calls into this factory.
        /// </summary>
        public void ImportCompleted()
        {
            m_objectSpace.PersistBulk();
            m_objectSpace.PersistTransients();
            m_objectSpace.ResumeDependencyProcessing();
            m_objectSpace.CloseCurrentTransaction();

            m_objectSpace.Dispose();
            m_objectSpace = null;

            if (null != m_provider)
            {
                m_provider.SetFeatureCallback(null);
                m_provider = null;
            }
        }

        /// <summary>
        /// Disposes the object space only if it is not already disposed, then drops the feature
        /// factory and models. During a rollover the caller assigns a new space right after and
        /// rebuilds them with SetUpModels.
        /// </summary>
        public void Dispose()
        {
            if ((null != m_objectSpace) && (!m_objectSpace.IsDisposed))
            {
                m_objectSpace.Dispose();
            }
            m_objectSpace = null;
            m_featureFactory = null;

            m_geoModel = null;
            m_planSpace = null;
        }
        #endregion

        #region Scanning
        private void GetDefaultFeatureNames()
        {
            // GetNames and GetValues return members in the same order, so the shared index pairs
            // each name with its value.
            string[] enumNames = System.Enum.GetNames(typeof(DTMFeatureType));
            Array enumValues = System.Enum.GetValues(typeof(DTMFeatureType));
            int index = 0;
            foreach (string name in enumNames)
            {
                // The enum member name serves as the localization key.
                m_defaultFeatureNames.Add((DTMFeatureType)enumValues.GetValue(index), StringLocalizer.Instance.GetLocalizedString(name));
                index += 1;
            }
        }

        public bool ScanRequired
        {
            get { return m_scanRequired; }
        }
        #endregion

        #region Model management
        /// <summary>
        /// Creates the geometric model if it is missing and ensures a 3D space exists, because
        /// every entity here is created in ThreeDSpace.
        /// </summary>
        private void SetUpModels()
        {
            // Get models from the ObjectSpace
            m_geoModel = GeometricModel.GetGeometricModelAndCreateIfDontExist(m_objectSpace);

            // always have one of these
            m_planSpace = m_geoModel.PlanSpace;
            m_geoModel.CreateThreeDSpaceIfNotExist();
            m_civilModel = m_geoModel.CivilModel;
        }
        #endregion

        #region Feature factory

        /// <summary>
        /// Puts the looked-up settings, which are null when not found, on the shared feature
        /// factory. Each Add method then reads m_featureFactory.ObjectSettings to decide naming and
        /// whether to quick-import.
        /// </summary>
        private void SetObjectSettings(string featureName)
        {
            ObjectSettings oSettings = null;

            if (!m_objectSettingsMap.TryGetValue(featureName, out oSettings))
            {
                bool found = ContentManagementModel.ContentManagementModel.TryGetObjectSettingsByName(m_objectSpace, featureName, out oSettings);
                m_objectSettingsMap[featureName] = oSettings;
            }

            m_featureFactory.ObjectSettings = oSettings;
        }


        #region Transforms

        /// <summary>
        /// Works in place: reprojects when the systems differ, then scales. For example, with
        /// m_fileUnits 0.3048 the point (10,20,5) becomes (3.048,6.096,1.524).
        /// </summary>
        private void TransformPoint(ref DPoint3d point)
        {
            if (!m_ignoreTranforms)
            {
                // Reprojection to the target GCS runs only when the image coordinate system and
                // the target are not reported as equivalent.
                if ((null != m_coordinateSystems) && (null != m_coordinateSystems.ImageCoordinateSystem) && (null != TargetGCS) && (!m_coordinateSystems.ImageCoordinateSystem.IsEquivalent(TargetGCS)))
                {
                    m_coordinateSystems.TransformPoint(ref point, TargetGCS);
                }

                // if the file units differ from meters then apply scaling
                if (m_fileUnits != METERS_TO_METERS)
                {
                    // Multiply writes the scaled result back into the ref parameter.
                    DTransform3d.FromUniformScaleAndFixedPoint(DPoint3d.Zero, m_fileUnits).Multiply(out point, point);
                }
            }
        }

        private DPoint3d[] TransformPoints(DPoint3d[] points)
        {
            if (!m_ignoreTranforms)
            {
                // Cloning leaves the caller's array untouched. When transforms are ignored, the
                // original array is returned as is.
                points = (DPoint3d[])points.Clone();
                if ((null != m_coordinateSystems) && (null != m_coordinateSystems.ImageCoordinateSystem) && (null != TargetGCS) && (!m_coordinateSystems.ImageCoordinateSystem.IsEquivalent(TargetGCS)))
                {
                    m_coordinateSystems.TransformPoints(points, TargetGCS);
                }

                // if the file units differ from meters then apply scaling
                if (m_fileUnits != METERS_TO_METERS)
                {
                    DTransform3d.FromUniformScaleAndFixedPoint(DPoint3d.Zero, m_fileUnits).MultiplyArrayInPlace(points);
                }
            }

            return points;
        }

        /// <summary>
        /// Picks a name in this order: the explicit feature name, then the settings NamePrefix,
        /// then the localized type name, but that last one only when m_nameFeatures is set. With no
        /// settings and no name, it bypasses the entity factories through QuickImportLinearFeature.
        /// Returns the persisted entity, or null.
        /// </summary>
        public LinearEntity3d AddLinearFeature(DTMFeatureId dtmFeatureId, string featureDefinitionName, string featureName, DTMFeatureType dtmFeatureType, DPoint3d[] pointArray)
        {
            SetObjectSettings(featureDefinitionName);

            // Points are transformed before the line string is built. A null line string ends in a
            // null return.
            LineString3d lineString = LineString3d.Create1(TransformPoints(pointArray));
            if (lineString != null)
            {
                string actualName = string.Empty;
                if (!string.IsNullOrEmpty(featureName))
                {
                    actualName = featureName;
                }
                else if (null != m_featureFactory.ObjectSettings)
                {
                    actualName = m_featureFactory.ObjectSettings.NamePrefix;
                }
                if (string.IsNullOrEmpty(actualName) && m_nameFeatures)
                {
                    actualName = m_defaultFeatureNames[dtmFeatureType];
                }
                // Example: an empty feature name, no object settings and m_nameFeatures false lead
                // here to the quick import.
                if ((null == m_featureFactory.ObjectSettings) && (string.IsNullOrEmpty(actualName)))
                {
                    return QuickImportLinearFeature(lineString);
                }

                if (!string.IsNullOrEmpty(actualName))
                {
                    // GetNextAvailableName returns a name derived from actualName that is not yet
                    // used in the linear entity name set.
                    actualName = m_geoModel.LinearEntityNameSet.GetNextAvailableName(actualName, null);
                }

                LinearEntity3d linearEntity3d = null;

                // An empty name at this point means settings exist but gave an empty prefix and
                // default naming is off, so an unnamed entity is made with the plain factory.
                if (string.IsNullOrEmpty(actualName))
                {
                    linearEntity3d = m_geoModel.ThreeDSpace.GetLinearEntity3dFactory().CreateLinearEntity3d(lineString, true, true);
                }
                else
                {
                    linearEntity3d = m_geoModel.ThreeDSpace.GetFeaturizedLinearEntity3dFactory(actualName, m_featureFactory).CreateLinearEntity3d(lineString, true, true);
                }

                if (null != linearEntity3d)
                {
                    m_objectSpace.PersistChanges(linearEntity3d);

                    return linearEntity3d;
                }
            }
            return null;
        }

        /// <summary>
        /// Unlike linear features, points always get a name, falling back to the localized "Point",
        /// and are never quick-imported. Each created point entity is marked GeometryClass.Normal
        /// and persisted.
        /// </summary>
        public PointEntity3d AddPointFeature(DTMFeatureId dtmFeatureId, string featureNameDefinition, string featureName, DPoint3d point)
        {
            SetObjectSettings(featureNameDefinition);

            string actualName = string.Empty;
            if (!string.IsNullOrEmpty(featureName))
            {
                actualName = featureName;
            }
            else if (null != m_featureFactory.ObjectSettings)
            {
                actualName = m_featureFactory.ObjectSettings.NamePrefix;
            }

            if (string.IsNullOrEmpty(actualName))
            {
                actualName = StringLocalizer.Instance.GetLocalizedString("Point");
            }
            // The unique name is reserved before the point is transformed or created.
            actualName = m_geoModel.PointEntityNameSet.GetNextAvailableName(actualName, null);

            TransformPoint(ref point);

            PointEntity3d pointEntity3d = m_geoModel.ThreeDSpace.GetFeaturizedPointEntity3dFactory(actualName, m_featureFactory).CreatePointEntity3d(point);

            if (null != pointEntity3d)
            {
                pointEntity3d.GeometryClass = GeometryClass.Normal;

                m_objectSpace.PersistChanges(pointEntity3d);

                return pointEntity3d;
            }

            return null;
        }

        /// <summary>
        /// Groups consecutive primitives into open curve vectors. Example: A ends at (1,0,0) and B
        /// starts at (1,0,0.0005), so they stay together; C starts at (5,0,0), so it begins a new
        /// vector. An empty input yields a list with one null entry.
        /// </summary>
        private List<CurveVector> SplitCurveVector(CurveVector curveVector)
        {
            List<CurveVector> list = new List<CurveVector>();

            CurvePrimitive prevCurve = null;
            CurveVector newCurveVector = null;
            DPoint3d prevPoint = new DPoint3d();
            foreach (Bentley.GeometryNET.CurvePrimitive curve in curveVector)
            {
                DPoint3d start, end;
                curve.GetStartEnd(out start, out end);
                // A new open curve vector starts whenever a primitive's start is farther than 0.001
                // from the previous primitive's end, so disconnected runs become separate
                // elements.
                if (prevCurve != null && !start.IsWithinTolerance(prevPoint, .001))
                {
                    list.Add(newCurveVector);
                    newCurveVector = null;
                }
                if (newCurveVector == null)
                {
                    newCurveVector = new CurveVector(CurveVector.BoundaryType.Open);
                }
                newCurveVector.Add(curve);
                prevPoint = end;
                prevCurve = curve;
            }
            list.Add(newCurveVector);
            return list;
        }

        /// <summary>
        /// Writes the line straight into the DgnModel behind the 3D space as drafting elements. A
        /// null or zero-length line yields null. Every split piece is added to the model, but an
        /// entity is returned only when exactly one element was made.
        /// </summary>
        protected LinearEntity3d QuickImportLinearFeature(LineString3d linestring3d)
        {
            if ((null == linestring3d) || (linestring3d.Length == 0.0))
            {
                return null;
            }

            //Simply pass a DgnElementData as-is
            Element extendedData;
            if (!m_objectSpace.TryGetExtendedData<Element>(m_geoModel.ThreeDSpace, out extendedData))
            {
                return null;
            }

            CurveVector curveVector = linestring3d.GetCurveVector();

            DgnModel model = extendedData.DgnModel;
            // Converts meters to model units by scaling by UorPerMeter and then offsetting by
            // GlobalOrigin. For example, with 1000 UOR per meter and a zero origin, (2,3,0)
            // becomes (2000,3000,0).
            curveVector.Transform(DTransform3d.FromMatrixAndTranslation(DMatrix3d.Scale(model.GetModelInfo().UorPerMeter), model.GetModelInfo().GlobalOrigin));

            IObjectAgenda agenda = ServiceManager.Instance.GetService<IObjectAgendaFactory>()?.GetNewObjectAgenda();
            // Splitting runs after the UOR transform, so the 0.001 gap tolerance is measured in
            // model units.
            foreach (CurveVector curve in SplitCurveVector(curveVector))
            {
                Element element = DraftingElementSchema.ToElement(model, curve, null);
                element.AddToModel();
                agenda.Insert(element);
            }

            // Only a single element maps back to one LinearEntity3d; two or more pieces stay in
            // the model but null is returned.
            if (agenda.Count == 1)
            {
                return m_objectSpace.GetObject(agenda.GetEntry(0)) as LinearEntity3d;
            }
            return null;
        }

        /// <summary>
        /// Writes each point as a zero-length line element at its UOR position. It returns silently
        /// when the 3D space has no extended data. The progress value advances per point, but no
        /// maximum is set here.
        /// </summary>
        private void QuickImportPointList(DPoint3d[] points)
        {
            //Simply pass a DgnElementData as-is
            Element extendedData;
            if (!m_objectSpace.TryGetExtendedData<Element>(m_geoModel.ThreeDSpace, out extendedData))
            {
                return;
            }

            DgnModel model = extendedData.DgnModel;
            DTransform3d transform = DTransform3d.FromMatrixAndTranslation(DMatrix3d.Scale(model.GetModelInfo().UorPerMeter), model.GetModelInfo().GlobalOrigin);

            int count = 0;
            foreach (DPoint3d point in points)
            {
                count = count + 1;
                if (null != m_progressController)
                {
                    m_progressController.SetProgressValue(count);
                }

                DPoint3d thisPoint = point;
                transform.MultiplyInPlace(ref thisPoint);

                Element p = new LineElement(model, null, new DSegment3d(thisPoint, thisPoint));
                //Add it to the dgnModel
                p.AddToModel();
            }
        }

        /// <summary>
        /// With neither a feature name nor object settings, the points are quick-imported and
        /// nothing else happens. Otherwise points are created in featurized point groups of at most
        /// MAXPOINTPACKCOUNT, each persisted and followed by a rollover. The method returns null on
        /// every path.
        /// </summary>
        public PointGroup AddPointGroup(DTMFeatureId dtmFeatureId, string featureNameDefinition, string featureName, DPoint3d[] points)
        {
            SetObjectSettings(featureNameDefinition);

            string actualName = string.Empty;

            if (!string.IsNullOrEmpty(featureName))
            {
                actualName = featureName;
            }
            else if (null != m_featureFactory.ObjectSettings)
            {
                actualName = m_featureFactory.ObjectSettings.NamePrefix;
            }
            else if (string.IsNullOrEmpty(actualName))
            {
                QuickImportPointList(TransformPoints(points));
                return null;
            }

            // Reached when settings exist but their NamePrefix is empty.
            if (string.IsNullOrEmpty(actualName))
            {
                actualName = StringLocalizer.Instance.GetLocalizedString("Point");
            }

            points = TransformPoints(points);

            if (points.Length != 0)
            {
                int packCount = 0;

                int progressCountPoints = 0;

                List<DPoint3d> pointPack = new List<DPoint3d>();

                if (null != m_progressController)
                {
                    string message = StringLocalizer.Instance.GetLocalizedString("PointGroupPointsCreated");
                    message = message.Replace("#0", actualName);
                    m_progressController.SetProgressStatus(message);
                    m_progressController.SetMaxProgressValue(points.Length);
                }

                foreach (DPoint3d point in points)
                {
                    pointPack.Add(point);
                    packCount += 1;
                    progressCountPoints += 1;
                    if (null != m_progressController)
                    {
                        m_progressController.SetProgressValue(progressCountPoints);
                    }

                    // as we cannot save the geometry in one element, if we have enough points split into the
                    //  element groups
                    if ((packCount == MAXPOINTPACKCOUNT) || (progressCountPoints == points.Length))
                    {
                        PointGroup pointGroup = m_geoModel.ThreeDSpace.GetFeaturizedPointGroupFactory(actualName, m_featureFactory)
                                                                 .CreatePointGroup(pointPack.ToArray());
                        m_objectSpace.PersistChanges(pointGroup);

                        // now we have to create the next modelspace
                        m_objectSpace.PersistBulk();
                        m_objectSpace.PersistTransients();
                        IObjectSpace os = m_objectSpace.GetIsolated();

                        Dispose();
                        m_objectSpace = os;

                        m_featureFactory = new DefaultFeatureFactory();
                        SetUpModels();
                        m_objectSpace.StartTransientMode();
                        m_objectSpace.StartBulkMode();
                        m_entityPackCount = 0;

                        pointPack = new List<DPoint3d>();
                        packCount = 0;
                    }

                    // Cancellation is checked after each point, so points gathered since the last
                    // flush are not created.
                    if ((null != m_progressController) && (m_progressController.Cancelled))
                    {
                        return null;
                    }
                }
            }

            return null;
        }
        #endregion

        /// <summary>
        /// Dispatches on the action kind and counts created point and linear entities. Returns the
        /// created entity, or null for point groups, failures or a null action.
        /// </summary>
        public Entity PerformAction(DTMLinearFeatureFactoryAction action)
        {
            Entity pchiEntity = null;

            if (null != action)
            {
                if (action.FactoryAction == DTMLinearFeatureFactoryAction.Action.AddPoint)
                {
                    // CreateAction gives AddPoint actions exactly one point.
                    DPoint3d pointArray = action.Points[0];
                    pchiEntity = AddPointFeature(action.FeatureID, action.GeometryAspectName, action.FeatureName, pointArray);
                    if (null != pchiEntity) { ++m_entityPackCount; };
                }
                else if (action.FactoryAction == DTMLinearFeatureFactoryAction.Action.AddLinearFeature)
                {
                    DPoint3d[] pointArray = action.Points.ToArray();
                    pchiEntity = AddLinearFeature(action.FeatureID, action.GeometryAspectName, action.FeatureName, action.FeatureType, pointArray);
                    if (null != pchiEntity) { ++m_entityPackCount; };
                }
                else if (action.FactoryAction == DTMLinearFeatureFactoryAction.Action.AddPointGroup)
                {
                    DPoint3d[] pointArray = action.Points.ToArray();
                    PointGroup pointGroup = AddPointGroup(action.FeatureID, action.GeometryAspectName, action.FeatureName, pointArray);
                }

                // now we have to create the next modelspace
                if (m_entityPackCount >= MAXENTITYPACKCOUNT)
                {
                    m_objectSpace.PersistBulk();
                    m_objectSpace.PersistTransients();
                    IObjectSpace tempSpace = m_objectSpace.GetIsolated();

                    Dispose();
                    m_objectSpace = tempSpace;

                    m_featureFactory = new DefaultFeatureFactory();
                    SetUpModels();
                    m_objectSpace.StartTransientMode();
                    m_objectSpace.StartBulkMode();
                    m_entityPackCount = 0;
                }
            }

            return pchiEntity;
        }

        /// <summary>
        /// Spot features are dropped unless spot levels are included, and None is always dropped.
        /// One point gives AddPoint, a Spot with more points gives AddPointGroup, and any other
        /// type with two or more points gives AddLinearFeature. A count of zero or less gives null.
        /// Only the first numberOfPoints entries are copied.
        /// </summary>
        public DTMLinearFeatureFactoryAction CreateAction(long featureId, string geometryAspectName, string featureName, string description, int featureType, DPoint3d[] points, int numberOfPoints)
        {
            DTMFeatureType dtmFeatureType = (DTMFeatureType)System.Convert.ToInt32(featureType);
            if ((dtmFeatureType == DTMFeatureType.Spot) || (dtmFeatureType == DTMFeatureType.None))
            {
                // SpotLevels are a display artifact and should not be included
                if (!m_includeSpotLevels)
                {
                    return null;
                }
            }
            // None gets past the first check when spot levels are included, but is rejected here.
            if (dtmFeatureType == DTMFeatureType.None)
            {
                return null;
            }

            DTMFeatureId dtmFeatureId = DTMFeatureId.FromId(featureId);

            DTMLinearFeatureFactoryAction action = new DTMLinearFeatureFactoryAction();
            action.FeatureID = dtmFeatureId;
            action.FeatureType = dtmFeatureType;
            action.FeatureName = featureName;
            action.GeometryAspectName = geometryAspectName;
            action.Description = description;

            if (numberOfPoints > 0)
            {
                // Example: a Breakline with one point becomes an AddPoint action, not a linear
                // feature.
                if (DTMFeatureType.Spot == dtmFeatureType || numberOfPoints == 1)
                {
                    if (numberOfPoints == 1)
                    {
                        action.FactoryAction = DTMLinearFeatureFactoryAction.Action.AddPoint;
                        
                        action.Points.Add(points[0]);

                        return action;
                    }
                    else
                    {
                        action.FactoryAction = DTMLinearFeatureFactoryAction.Action.AddPointGroup;

                        for (int i = 0; i < numberOfPoints; i++)
                        {
                            action.Points.Add(points[i]);
                        }

                        return action;
                    }
                }
                else
                {
                    action.FactoryAction = DTMLinearFeatureFactoryAction.Action.AddLinearFeature;

                    for (int i = 0; i < numberOfPoints; i++)
                    {
                        action.Points.Add(points[i]);
                    }

                    return action;
                }
            }
            else
            {
                return null;
            }

        }

        #endregion

        #region Scanning
        /// <summary>
        /// Browses six linear feature types in a fixed order, then all point features. Each feature
        /// goes through CreateAction and PerformAction with definition name "Default" and no
        /// feature name.
        /// </summary>
        public void ScanDTM(DTM dtm)
        {
            // if we have not loaded it with an export provider then we have to scan the DTM
            if (!m_scanRequired) { return; }

            // Scanned points are used raw; the flag is reset to false after browsing, even if a
            // caller set it earlier.
            m_ignoreTranforms = true;

            LinearFeaturesBrowsingCriteria criteria = new LinearFeaturesBrowsingCriteria();

            // first get the break lines since they should have a single name
            dtm.BrowseLinearFeatures(criteria, DTMFeatureType.Breakline, LinearElementHandler, null);
            dtm.BrowseLinearFeatures(criteria, DTMFeatureType.RidgeSoft, LinearElementHandler, null);
            dtm.BrowseLinearFeatures(criteria, DTMFeatureType.VoidSoftLine, LinearElementHandler, null);
            dtm.BrowseLinearFeatures(criteria, DTMFeatureType.Island, LinearElementHandler, null);
            dtm.BrowseLinearFeatures(criteria, DTMFeatureType.Hole, LinearElementHandler, null);
            dtm.BrowseLinearFeatures(criteria, DTMFeatureType.EXT_BuildSoft, LinearElementHandler, null);

            PointFeaturesBrowsingCriteria pointFeatureCriteria = new PointFeaturesBrowsingCriteria();

            dtm.BrowsePointFeatures(pointFeatureCriteria, PointFeaturesHandler, null);

            m_ignoreTranforms = false;
        }

        /// <summary>
        /// Always returns true for every feature, whether or not an action was created.
        /// </summary>
        private bool LinearElementHandler(DTMFeatureInfo featureInfo, object oArg)
        {
            long featureId = featureInfo.DtmFeatureId.Id;
            int featureType = Convert.ToInt32(featureInfo.DtmFeatureType);
            DPoint3d[] lePoints = featureInfo.Points;
            DTMLinearFeatureFactoryAction action = this.CreateAction(featureId, "Default", string.Empty, string.Empty, featureType, lePoints, lePoints.Length);

            if (action != null)
            {
                this.PerformAction(action);
            }

            return true;
        }

        private bool PointFeaturesHandler(DTMFeatureInfo dtmFeatureInfo, object oArg)
        {
            long featureId = dtmFeatureInfo.DtmFeatureId.Id;
            int featureType = Convert.ToInt32(dtmFeatureInfo.DtmFeatureType);
            DPoint3d[] points = dtmFeatureInfo.Points;
            DTMLinearFeatureFactoryAction action = this.CreateAction(featureId, "Default",  string.Empty, string.Empty, featureType, points, points.Length);
            if (action != null)
            {
                this.PerformAction(action);
            }

            return true;
        }
        #endregion

        /// <summary>
        /// Set only by the callback when the progress controller reports cancellation. Once set,
        /// every later callback returns immediately.
        /// </summary>
        public bool Cancelled { get { return m_cancelled; } }

        /// <summary>
        /// The provider calls this through native marshalling: strings arrive as wide-character
        /// pointers, and the points array length comes from numberOfPoints (parameter index 6). It
        /// updates the progress status, checks for cancellation and skips feature types not in the
        /// name map.
        /// </summary>
        private void ImportExportFeatureCallback(long featureId, [MarshalAs(UnmanagedType.LPWStr)] string geometryAspectName, [MarshalAs(UnmanagedType.LPWStr)] string featureName, [MarshalAs(UnmanagedType.LPWStr)] string description, int featureType, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 6)] DPoint3d[] points, int numberOfPoints)
        {
            if (m_cancelled)
            {
                return;
            }

            if (null != m_progressController)
            {
                string featureNameToUse = featureName;
                if (string.IsNullOrEmpty(featureNameToUse))
                {
                    // For a value with no enum member, ToString gives the number itself.
                    featureNameToUse = ((DTMFeatureType)featureType).ToString();
                }
                m_progressController.SetProgressStatus("Importing " + featureNameToUse);

                if (m_progressController.Cancelled)
                {
                    m_cancelled = true;
                    return;
                }
            }

            if (m_defaultFeatureNames.ContainsKey((DTMFeatureType)featureType))
            {
                DTMLinearFeatureFactoryAction action = this.CreateAction(featureId, geometryAspectName, featureName, description, featureType, points, numberOfPoints);

                if (action != null)
                {
                    this.PerformAction(action);
                }
            }
        }

        /// <summary>
        /// ScanDTM overwrites this value and leaves it false when it finishes.
        /// </summary>
        public bool IgnoreTransforms { set { m_ignoreTranforms = value; } get { return m_ignoreTranforms; } }

        /// <summary>
        /// Target system for reprojection; when it is null, points are only scaled.
        /// </summary>
        BaseGCS TargetGCS { get { return m_targetGCS; } }
    }
}
