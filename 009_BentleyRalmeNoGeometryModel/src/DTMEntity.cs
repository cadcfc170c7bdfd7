/*
 * Wraps a terrain model (DTM) as a surface entity. The terrain sits behind a DTMElementProxy:
 * Surface, SurfaceElement and DTM all read through it, and AssignGeometry, AssignDTM and
 * AssignGeometryProxy replace what it holds. AddSource gives each source a user tag from
 * GetNextUserTag, which keeps one counter per tag range. Only DTMEntitySource instances are
 * stored; rule-based sources are found through AllAffectingRules. Removing a source deletes the
 * terrain features carrying its tag, or swaps in an empty terrain with the same triangulation
 * parameters when nothing else would remain. The nested IncrementalDTMSurfaceClipper collects clip
 * and mesh boolean results in a working DTM, which callers then turn into a new entity or assign
 * to an existing one.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.GeometryModel.ContentManagement;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects.RuleManagement;
using Bentley.RalmeNo.TerrainModel;
using Bentley.TerrainModelNET;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Solids;

namespace Bentley
{
    namespace RalmeNo
    {
        namespace GeometryModel
        {
            /// <summary>
            /// Surface Entity for Digital Terrain Model.
            /// </summary>
            public sealed class DTMEntity : SurfaceEntity
            {
                #region Manifestation
                /// <summary>
                /// Every read of Surface, SurfaceElement and DTM goes through this proxy. Replacing
                /// the proxy (AssignGeometryProxy) or its content (AssignGeometryNoClone) changes
                /// what all of them return. The bool and parameterless constructors leave it unset.
                /// </summary>
                private DTMElementProxy m_geometryProxy;
                #endregion

                #region user information
                /// <summary>
                /// Holds one DTMUserTag per tag range, each carrying the next tag to hand out.
                /// GetNextUserTag adds entries the first time a range is asked for.
                /// </summary>
                private IList m_userTags = new ArrayList();
                /// <summary>
                /// Holds only DTMEntitySource objects, because AddSource filters on that type.
                /// Rule-based sources are looked up through AllAffectingRules instead.
                /// </summary>
                private IList m_sources = new ArrayList();
                private IObjectHolder m_threedSpace = new ObjectHolder();
                #endregion

                #region touchCounts
                /// <summary>
                /// These counters have no behaviour attached in this class. Touch and
                /// TouchForPersistenceOnly increment them, and the internal properties let other
                /// code read or reset them.
                /// </summary>
                private int m_touchCount;
                private int m_touchForPersistenceOnlyCount;
                #endregion

                /// <summary>
                /// cloneTerrain decides whether the holder receives the caller's element or its
                /// Clone(). Create(DTMElement) asks for the clone. Create(DTM) does not, since it
                /// has just built the element itself.
                /// </summary>
                internal DTMEntity(DTMElement data, bool cloneTerrain) : base(true) // The true assigns a new sync ID.
                {
                    m_geometryProxy = new LightDTMElementHolder(cloneTerrain ? data.Clone() as DTMElement : data);
                }
                /// <summary>
                /// Chains to the bool constructor with false, so no sync ID is assigned and no
                /// geometry proxy is created.
                /// </summary>
                private DTMEntity()
                    : this(false) // The false here prevents the SyncId from being assigned.
                {
                }
                /// <summary>
                /// The returned entity has no sync ID and no geometry proxy. A proxy has to be
                /// installed with AssignGeometryProxy before Surface or DTM is read.
                /// </summary>
                internal static DTMEntity CreateDTMEntity()
                {
                    // Only intended to be called from DeSerializationLoad.
                    return new DTMEntity();
                }
                // Used by DeSerializationLoad
                private DTMEntity(bool assignNewSyncId)
                    : base(assignNewSyncId)
                {
                }
                /// <summary>
                /// Releases only the geometry proxy. The null check covers entities built through
                /// CreateDTMEntity, which never set one.
                /// </summary>
                internal void Dispose()
                {
                    if (m_geometryProxy != null)
                    {
                        m_geometryProxy.Dispose();
                    }
                }
                /// <summary>
                /// Asserts that some portion of the object's data got changed
                /// </summary>
                public void Touch()
                {
                    m_touchCount++;
                }
                internal void TouchForPersistenceOnly()
                {
                    m_touchForPersistenceOnlyCount++;
                }
                /// <summary>
                /// Gets the number of times contents have been set.
                /// </summary>
                internal int TouchCount
                {
                    get { return m_touchCount; }
                    set { m_touchCount = value; }
                }

                internal int TouchForPersistenceOnlyCount
                {
                    get { return m_touchForPersistenceOnlyCount; }
                    set { m_touchForPersistenceOnlyCount = value; }
                }

                /// <summary>
                /// Assigns a clone of the supplied DTM element as the new surface of this entity.
                /// </summary>
                /// <param name="dtm">The new DTM element.</param>
                public void AssignGeometry(Bentley.RalmeNo.Geometry.DTMElement dtm)
                {
                    // Passes dtm.Clone() rather than dtm itself. Internal callers that have just
                    // built their own element, such as AssignDTM, skip the clone by calling
                    // AssignGeometryNoClone.
                    AssignGeometryNoClone((dtm.Clone()) as Bentley.RalmeNo.Geometry.DTMElement);
                }

                internal void AssignGeometryNoClone(Bentley.RalmeNo.Geometry.DTMElement dtm)
                {
                    // Changes the geometry held by the current proxy instead of swapping the
                    // proxy, so a proxy must already exist.
                    this.m_geometryProxy.SetGeometry(dtm);
                }

                internal void AssignGeometryProxy(DTMElementProxy dtmProxy)
                {
                    if (m_geometryProxy != null)
                    {
                        // Before the swap, the incoming proxy takes over whatever TakeInfoFrom
                        // copies from the old one. When no proxy exists yet, as after
                        // CreateDTMEntity, the new proxy is installed as it is.
                        dtmProxy.TakeInfoFrom(m_geometryProxy);
                    }
                    this.m_geometryProxy = dtmProxy;
                }

                /// <summary>
                /// Transformation is not applied to terrain surfaces.
                /// </summary>
                /// <param name="transform">The transformation.</param>
                public override void Transform(DTransform3d transform)
                {

                }

                /// <summary>
                /// The DTMElement representation of this DTM Entity.
                /// </summary>
                public Bentley.RalmeNo.Geometry.DTMElement Surface
                {
                    get
                    {
                        return m_geometryProxy.GetGeometry();
                    }
                }

                internal DTMElementProxy DTMElementProxy
                {
                    get { return m_geometryProxy; }
                }
                /// <summary>
                /// Cloning is not supported for DTM entities.
                /// </summary>
                /// <returns>Always null.</returns>
                public override SurfaceEntity Clone()
                {
                    return null;
                }
                /// <summary>
                /// Get SurfaceElement of the DTM Entity.
                /// </summary>
                public override SurfaceElement SurfaceElement
                {
                    get { return Surface; }
                }


                /// <summary>
                /// Create a new DTM Entity using TerrainModelNET.
                /// </summary>
                /// <param name="dtm">The DTM supplied to create a new DTM Entity.</param>
                /// <returns>A new DTM Entity.</returns>
                internal static DTMEntity Create(DTM dtm)
                {
                    // Wraps the given terrain in a new DTMElement and passes false, so Clone() is
                    // not called on that new element.
                    return new DTMEntity(new DTMElement(dtm), false);
                }

                /// <summary>
                /// Create a new DTM Entity from a DTM element.
                /// </summary>
                /// <param name="terrain">The DTM supplied to create a new DTM Entity.</param>
                /// <returns>A new DTM Entity.</returns>
                internal static DTMEntity Create(DTMElement terrain)
                {
                    // Passes true, so the entity receives a Clone() of the caller's element rather
                    // than the element itself.
                    return new DTMEntity(terrain, true);
                }

                /// <summary>
                /// Builds an entity around a new, empty DTM by way of the Create(DTM) overload.
                /// </summary>
                internal static DTMEntity Create()
                {
                    return Create(new DTM());
                }

                public override System.Type ApplicationFeatureDefinitionType
                {
                    get { return typeof(TerrainObjectSettings); }
                }

                /// <summary>
                /// Browsing callback that copies one linear feature into another terrain. oArg must
                /// be an ArrayList with the target DTM at index 0 and an IDictionary mapping old
                /// feature ids to new ones at index 1. If either cast gives null, the feature is
                /// skipped without any error.
                /// </summary>
                private bool LinearFeaturesBrowsingHandler(DTMFeatureInfo featureInfo, object oArg)
                {
                    ArrayList args = oArg as ArrayList;

                    DTM dtm = args[0] as DTM;
                    IDictionary<DTMFeatureId, DTMFeatureId> changedFeatureIds = args[1] as IDictionary<DTMFeatureId, DTMFeatureId>;

                    if (dtm != null && changedFeatureIds !=null)
                    {
                        var newId = dtm.AddLinearFeature(featureInfo.Points, featureInfo.DtmFeatureType, featureInfo.DtmUserTag);

                        // Features whose id text begins with "-98" are still added to the target
                        // terrain, but their old-to-new id mapping is not recorded.
                        if (!featureInfo.DtmFeatureId.ToString().StartsWith("-98"))
                        {
                            changedFeatureIds.Add(featureInfo.DtmFeatureId, newId);
                        }
                    }
                    // Returns true for every feature, including skipped ones.
                    return true;
                }

                /// <summary>
                /// The rule that defines this surface, or null if it is not a ruled terrain.
                /// </summary>
                public EnhancedRule Rule
                {
                    get
                    {
                        // Scans the rules in AllAffectingRules order and returns the first one
                        // that is a DTMEntityRule or a DTMEntityByElementsRule. Rules of any other
                        // type are passed over.
                        foreach (IRule rule in this.AllAffectingRules)
                        {
                            DTMEntityRule dtmEntityRule = rule as DTMEntityRule;
                            if (null != dtmEntityRule)
                            {
                                return dtmEntityRule;
                            }
                            else 
                            {
                                DTMEntityByElementsRule dtmEntityByElementsRule = rule as DTMEntityByElementsRule;

                                if (null != dtmEntityByElementsRule)
                                    return dtmEntityByElementsRule;
                            }
                        }
                        return null;
                    }
                }

                #region methods

                /// <summary>
                /// Gets the current terrain model representation of this surface
                /// </summary>
                public DTM DTM
                {
                    get
                    {
                        // Read through the proxy on every call. A DTM fetched earlier may no
                        // longer be the entity's terrain once AssignDTM or AssignGeometry has run.
                        return this.m_geometryProxy.GetGeometry().DTM;
                    }
                }

                /// <summary>
                /// See <see cref="TerrainModelNET.DTM.LastModifiedTime"/>.
                /// </summary>
                public DateTime LastModifiedTime
                {
                    get { return DTM.LastModifiedTime; }
                }
                /// <summary>
                /// Assigns a terrain model directly
                /// </summary>
                public void AssignDTM(DTM dtm)
                {
                    // Does nothing when the given DTM equals the current one under !=. Otherwise
                    // it wraps the DTM in a new DTMElement and assigns it without calling Clone().
                    if (dtm != this.DTM)
                    {
                        this.AssignGeometryNoClone(new DTMElement(dtm));
                    }
                }

                #endregion

                /// <summary>
                /// Each call returns a new clipper with its own empty result state.
                /// </summary>
                internal override IncrementalSurfaceClipper GetSurfaceClipper()
                {
                    return new IncrementalDTMSurfaceClipper(this);
                }

                #region IDTMSource methods

                /// <summary>
                /// A null source is ignored. Every non-null source gets a fresh tag from its
                /// UserTagRange, and the tag is assigned before the type test. As a result, sources
                /// that are not DTMEntitySource are tagged but not stored.
                /// </summary>
                public void AddSource(IDTMSource dtmSource)
                {
                    if (dtmSource == null) return;

                    AssignUserTag(dtmSource);

                    if (dtmSource is DTMEntitySource)
                    {
                        m_sources.Add(dtmSource);
                    }
                }

                public bool RemoveSource(IDTMSource dtmSource)
                {
                    return RemoveSource(dtmSource, true);
                }

                /// <summary>
                /// With fromFeatureFromDTM true, the source's features are first deleted from the
                /// terrain. If that fails, false is returned and the source list is left unchanged.
                /// A source that is not a DTMEntitySource, or is not in the list, still yields
                /// true.
                /// </summary>
                public bool RemoveSource(IDTMSource dtmSource, bool fromFeatureFromDTM)
                {
                    if (dtmSource == null) return false;

                    if (fromFeatureFromDTM && !RemoveSourceFeatures(dtmSource)) return false;

                    if (dtmSource is DTMEntitySource)
                    {
                        if (m_sources.Contains(dtmSource))
                            m_sources.Remove(dtmSource);
                    }

                    return true;
                }
                /// <summary>
                /// Returns false as soon as one source forbids manual edits. Sources that are
                /// enhanced rules currently InUse are skipped, whatever their AllowManualEdit
                /// value. With no sources at all, the result is true.
                /// </summary>
                public bool AllowManualEdit(IObjectTracker objectSpace)
                {
                    foreach (IDTMSource dtmSource in GetAllDTMEntitySources(objectSpace))
                    {
                        EnhancedRule sourceRule = dtmSource as EnhancedRule;
                        if (sourceRule != null && sourceRule.RuleState == RuleState.InUse) continue;

                        if (dtmSource.AllowManualEdit == false)
                            return false;
                    }

                    return true;
                }

                /// <summary>
                /// Removes every terrain feature tagged with the source's UserTag. If the scan
                /// finds no feature with a different tag and the terrain has no random points
                /// either, the whole terrain is replaced instead. The replacement is an empty DTM
                /// with the same triangulation parameters. Example: a terrain holding only features
                /// tagged 5 and no random points, with a source tagged 5, ends as a new empty DTM.
                /// Any exception yields false.
                /// </summary>
                public bool RemoveSourceFeatures(IDTMSource dtmSource)
                {
                    if (dtmSource == null) return false;

                    long userTag = dtmSource.UserTag;
                    DTM dtm = this.DTM;

                    try
                    {
                        // Carries the tag being removed, and a flag the handler raises when it
                        // meets a feature with a non-null id and another tag.
                        BrowseAllSourceFeaturesArgs bsfa = new BrowseAllSourceFeaturesArgs(userTag);

                        using (DTMFeatureEnumerator dtmFeatures = new DTMFeatureEnumerator(dtm))
                        {
                            foreach(DTMFeatureInfo dtmFeatureInfo in dtmFeatures)
                            {
                                // The handler's return value is not used here, so every feature is
                                // visited even after OtherFeaturesFound is set.
                                this.SourceFeaturesHandler(dtmFeatureInfo, bsfa);
                            }
                        }

                        if (bsfa.OtherFeaturesFound == false)
                        {
                            bool hasRandomPoints = false;
                            // Asks for at most one random point, because finding any point is
                            // enough to know the terrain would not be empty after the delete.
                            PointsBrowsingCriteria pbc = new PointsBrowsingCriteria();
                            pbc.SelectionOption = PointSelection.AllRandomPoints;
                            pbc.MaxPoints = 1;
                            try
                            {
                                dtm.BrowsePoints(
                                    pbc,
                                    delegate(DPoint3d[] array, object userArg)
                                    {
                                        hasRandomPoints = true;
                                        // Sets the flag and returns false to end the browse after
                                        // the first batch; only the flag is needed.
                                        return false;
                                    },
                                    null);
                            }
                            catch
                            {
                            }
                            // An exception thrown inside BrowsePoints is swallowed and leaves
                            // hasRandomPoints false, so this branch then runs as well.
                            if (false == hasRandomPoints)
                            {
                                double maximumTriangleLength;
                                DTMEdgeOption edgeOption;
                                double maximumSide;
                                double edge;
                                // The triangulation settings are read before the old terrain is
                                // dropped, so the empty replacement triangulates the same way.
                                dtm.GetTriangulationParameters(out maximumSide, out edge, out edgeOption, out maximumTriangleLength);

                                dtm = new DTM();
                                dtm.SetTriangulationParameters(maximumSide, edge, edgeOption, maximumTriangleLength);
                                // AssignDTM wraps the new DTM in an element and stores it in the
                                // existing proxy.
                                this.AssignDTM(dtm);
                                return true;
                            }
                        }

                        // Reached when other features or random points remain. The terrain is
                        // converted to data state before the tagged features are deleted.
                        dtm.ConvertToDataState();
                        dtm.DeleteFeaturesByUserTag(userTag);

                        return true;
                    }
                    catch
                    {
                    }

                    // Reached only when something in the try block threw. RemoveSource then
                    // returns false and keeps the source in its list.
                    return false;
                }

                /// <summary>
                /// Shared state for one scan between RemoveSourceFeatures and
                /// SourceFeaturesHandler. The tag to match goes in, and whether a feature with
                /// another tag exists comes out.
                /// </summary>
                class BrowseAllSourceFeaturesArgs
                {
                    private long m_currentUserTag;
                    private bool m_otherFeaturesFound;

                    public BrowseAllSourceFeaturesArgs(long currentUserTag)
                    { 
                        m_currentUserTag = currentUserTag; 
                    }

                    public long CurrentUserTag
                    {
                        get { return m_currentUserTag;}
                    }

                    public bool OtherFeaturesFound
                    {
                        get { return m_otherFeaturesFound; }
                        set { m_otherFeaturesFound = value; }
                    }
                }

                private bool SourceFeaturesHandler(DTMFeatureInfo info, object obj)
                {
                    BrowseAllSourceFeaturesArgs args = obj as BrowseAllSourceFeaturesArgs;

                    // Random Points Has null Id
                    if ( ! info.DtmFeatureId.IsNullId && ( info.DtmUserTag != args.CurrentUserTag))
                    {                        
                        // A feature with a null id, such as a random point, never counts, whatever
                        // its tag. The first feature with a real id and a different tag sets the
                        // flag.
                        args.OtherFeaturesFound = true;
                        return false;
                    }

                    return true;
                }

                /// <summary>
                /// Collects stored sources whose range equals tagRange, then DTMEntitySourceRule
                /// objects from AllAffectingRules with that range. Stored sources come first, and
                /// both groups are appended in the order found.
                /// </summary>
                public IList<IDTMSource> GetDTMEntitySourcesByUserTagRange(IObjectTracker objectSpace, DTMFeatureUserTagRange tagRange)
                {
                    List<IDTMSource> list = new List<IDTMSource>();

                    foreach (DTMEntitySource dtmSource in m_sources)
                    {
                        if (dtmSource.UserTagRange == tagRange)
                            list.Add(dtmSource);
                    }

                    foreach (IRule rule in this.AllAffectingRules)
                    {
                        if (rule is DTMEntitySourceRule)
                        {
                            DTMEntitySourceRule sourceRule = rule as DTMEntitySourceRule;

                            if (sourceRule.UserTagRange == tagRange)
                                list.Add(sourceRule);
                        }
                    }
                    return list;
                }

                /// <summary>
                /// Stored sources are searched before rules, so if both hold the same tag the
                /// stored source is returned. Returns null when neither matches.
                /// </summary>
                public IDTMSource GetDTMEntitySourceByUserTag(IObjectTracker objectSpace, long userTag)
                {
                    foreach (DTMEntitySource dtmSource in m_sources)
                    {
                        if (dtmSource.UserTag == userTag)
                            return dtmSource;
                    }

                    foreach (IRule rule in this.AllAffectingRules)
                    {
                        if (rule is DTMEntitySourceRule)
                        {
                            DTMEntitySourceRule sourceRule = rule as DTMEntitySourceRule;

                            if (sourceRule.UserTag == userTag)
                                return sourceRule;
                        }
                    }
                    return null;
                }

                /// <summary>
                /// Unlike the two tag lookups, a rule is included here only when its
                /// TargetDTMEntity is this entity.
                /// </summary>
                public IList<IDTMSource> GetAllDTMEntitySources(IObjectTracker objectSpace)
                {
                    List<IDTMSource> list = new List<IDTMSource>();

                    foreach (DTMEntitySource dtmSource in m_sources)
                        list.Add(dtmSource);

                    foreach (IRule rule in this.AllAffectingRules)
                    {
                        if (rule is DTMEntitySourceRule)
                        {
                            DTMEntitySourceRule sourceRule = rule as DTMEntitySourceRule;
                            if (sourceRule.TargetDTMEntity != null && sourceRule.TargetDTMEntity == this)
                                list.Add(sourceRule);
                        }
                    }

                    return list;
                }

                #endregion

                #region MSName
                internal void SetMSName(string value)
                {
                    m_MSName = value;
                }

                private string m_MSName;
                /// <summary>
                /// Gets the DTM name
                /// </summary>
                public string MSName
                {
                    get
                    {
                        return m_MSName;
                    }
                }
                #endregion

                #region user tags and Next tags
                /// <summary>
                /// The setter replaces the whole list. ApplyAllEdits and the source lookups cast
                /// each item of whatever list is set to DTMEntitySource.
                /// </summary>
                internal IList DTMEntitySourceList
                {
                    get { return m_sources; } set { m_sources = value; }
                }

                /// <summary>
                /// Asks each stored source, in list order, to apply its edits for one phase.
                /// preTrianglution selects the phase before or after triangulation.
                /// </summary>
                private void ApplyAllEdits(DTM dtm, bool preTrianglution)
                {
                    foreach (DTMEntitySource dtper in DTMEntitySourceList)
                    {
                        dtper.ApplyEdits(dtm, preTrianglution);
                    }
                }

                /// <summary>
                /// Edits are applied both before and after triangulation, and the report from the
                /// middle Triangulate call is returned. DTM is re-read through the proxy at each
                /// step, so all three steps act on the current terrain.
                /// </summary>
                public TriangulationReport Retriangulate()
                {
                    ApplyAllEdits(DTM, true);
                    TriangulationReport triangulationReport = this.DTM.Triangulate();
                    ApplyAllEdits(DTM, false);

                    return triangulationReport;
                }

                /// <summary>
                /// This is design time information, so it is okay to plant a link to threed.  Make no more.
                /// </summary>
                internal IObjectHolder ThreeDSpaceHolder
                {
                    get
                    {
                        return this.m_threedSpace;
                    }
                    set
                    {
                        this.m_threedSpace = value;
                    }
                }

                internal IList UserTagList
                {
                    get { return m_userTags; }
                    set { m_userTags = value; }
                }

                /// <summary>
                /// Assigns the next user tag of the source's tag range to the source.
                /// </summary>
                /// <param name="source"></param>
                private void AssignUserTag(IDTMSource source)
                {
                    source.UserTag = GetNextUserTag(source.UserTagRange);
                }

                /// <summary>
                /// Hands out tags per range. If a DTMUserTag exists for the range, its NextTag is
                /// returned and then advanced. Otherwise a new DTMUserTag is stored with its
                /// NextTag advanced once, and the range's own numeric value is returned as the
                /// first tag. Example: the first call for a range returns (long)range, and the next
                /// call returns the stored NextTag.
                /// </summary>
                internal long GetNextUserTag(DTMFeatureUserTagRange userTagRange)
                {
                    foreach (DTMUserTag existingUserTag in m_userTags)
                    {
                        if (existingUserTag.TagRange != userTagRange)
                            continue;
                        else
                        {
                            long retVal = existingUserTag.NextTag;
                            existingUserTag.NextTag++;
                            return retVal;
                        }
                    }

                    DTMUserTag newUserTag = new DTMUserTag(userTagRange);
                    newUserTag.NextTag++;
                    m_userTags.Add(newUserTag);
                    return (long)userTagRange;
                }
                #endregion

                /// <summary>
                /// Terrain entities report no boundary entities; the result is an empty list, never
                /// null.
                /// </summary>
                public override List<LinearEntity> GetBoundaries()
                {
                    return new List<LinearEntity>();
                }
                internal override void DoNotInheritFromSurfaceEntityInAnOutsideAssembly()
                {
                }
                #region internal class

                /// <summary>
                /// Collects clip and boolean results in m_currentDTM. Results reach an entity only
                /// through the Get...SurfaceEntity or Assign... methods.
                /// </summary>
                internal class IncrementalDTMSurfaceClipper : IncrementalSurfaceClipper
                {
                    #region private variables

                    private DTMEntity m_dtmEntity;
                    /// <summary>
                    /// Stays null until the first clip of a line-string boundary or the first
                    /// successful boolean; HasClip tests exactly this.
                    /// </summary>
                    private DTM m_currentDTM;

                    /// <summary>
                    /// Ids of the void features added by GetBooleanDTM across all boolean calls,
                    /// exposed through DTMFeaturedIds.
                    /// </summary>
                    IList<DTMFeatureId> m_dtmFeaturedIds = new List<DTMFeatureId>();

                    #endregion

                    #region Public methods

                    public IncrementalDTMSurfaceClipper(DTMEntity dtm)
                    {
                        m_dtmEntity = dtm;
                    }

                    /// <summary>
                    /// SurfaceEntityClippingMethod.Internal maps to Inside, and every other method
                    /// maps to Include. Each primitive that converts to a line string clips once.
                    /// The first clip starts from the entity's DTM and later ones from the previous
                    /// result, so several boundaries narrow the result in turn. Other primitives
                    /// are skipped, and with none left m_currentDTM keeps its previous value.
                    /// </summary>
                    public override void Clip(CurveVector cvBoundary, SurfaceEntityClippingMethod clipMethod)
                    {
                        DTMClippingMethod method = DTMClippingMethod.Inside;
                        if (clipMethod == SurfaceEntityClippingMethod.Internal)
                            method = DTMClippingMethod.Inside;
                        else
                            method = DTMClippingMethod.Include;

                        foreach (CurvePrimitive curPrim in cvBoundary)
                        {
                            List<DPoint3d> points = new List<DPoint3d>();
                            if (curPrim.TryGetLineString(points))
                            {
                                if (m_currentDTM == null)
                                    m_currentDTM = m_dtmEntity.DTM.CloneAndClip(points, method);
                                else
                                    m_currentDTM = m_currentDTM.CloneAndClip(points, method);
                            }
                        }
                    }

                    /// <summary>
                    /// Cuts holes into dtm for the inner rings of a boolean result mesh, then
                    /// triangulates it. A boundary becomes a Void feature only if it strokes to at
                    /// least four vertices, is closed, and has at least one vertex not equal to any
                    /// point of dtm's outer boundary. A ring lying wholly on the outer boundary is
                    /// left alone.
                    /// </summary>
                    private void GetBooleanDTM(DTM dtm, SurfaceEntity meshSurface)
                    {
                        if (meshSurface == null)
                            return;

                        DPoint3d[] outterBoundary = dtm.GetBoundary();
                        List<LinearEntity> boundaries = (meshSurface as MeshSurfaceEntity).GetBoundaries();

                        for (int i = 0; i < boundaries.Count; i++)
                        {
                            LinearPointCollection lpc = (boundaries[i] as LinearEntity3d).BaseGeometry.StrokeByChord(Helpers.DefaultCurveStroking);

                            // A closed ring needs at least four vertices, because the closing
                            // point repeats the first one (a triangle gives 3 + 1).
                            if (lpc.Count < 4)
                                continue;

                            var points = lpc.GetVertices();

                            if (DTMEntityErrorFactory.IsElementClosed(points))
                            {
                                bool isOnDTMBoundary = false;

                                // Stops at the first vertex with no match on the outer boundary,
                                // leaving isOnDTMBoundary false. If every vertex matches, the flag
                                // ends true.
                                foreach (var p in points)
                                {
                                    isOnDTMBoundary = false;
                                    foreach (var p2 in outterBoundary)
                                    {
                                        if (p.Equals(p2))
                                        {
                                            isOnDTMBoundary = true;
                                        }
                                    }

                                    if (false == isOnDTMBoundary)
                                        break;
                                }

                                if (false == isOnDTMBoundary)
                                    m_dtmFeaturedIds.Add(dtm.AddLinearFeature(lpc.GetVertices(), DTMFeatureType.Void));
                            }

                        }

                        // Retriangulates even when no void was added.
                        dtm.Triangulate();

                        return;
                    }

                    /// <summary>
                    /// Turns the current result, or the entity's terrain if nothing has been
                    /// clipped yet, into a polyface. It then combines that polyface with the
                    /// polyfaces of the MeshSurfaceEntity members of the set; other entity types
                    /// are ignored. On success the working DTM becomes a clone of that input
                    /// terrain, with voids added for the holes of the result.
                    /// </summary>
                    public override void Boolean(SurfaceEntityNameSet meshEntSet, SurfaceEntityBooleanMethod booleanMethod)
                    {
                        IList<PolyfaceHeader> polyFaces = new List<PolyfaceHeader>();
                        SurfaceElementResult opResult = null;

                        foreach (NamedEntity namedsurface in meshEntSet)
                        {
                            SurfaceEntity meshSurface = namedsurface as SurfaceEntity;
                            if (meshSurface is MeshSurfaceEntity)
                                polyFaces.Add((meshSurface as MeshSurfaceEntity).Surface.Polyface);
                        }

                        // Chaining on m_currentDTM lets a clip followed by a boolean build on the
                        // clipped terrain.
                        DTM dtm = this.m_currentDTM;// Apply on already updated m_currentDTM 

                        if (null == dtm)
                            dtm = this.m_dtmEntity.DTM;

                        MeshElement meshElem1 = new MeshElement(CivilDTM.CreatePolyface(dtm));

                        PolyfaceHeader outputPolyFace = null;
                        int Status = 0;

                        // A throw from DoBoolean leaves Status at 0, which is handled like any
                        // other failure: m_currentDTM keeps its previous value.
                        try
                        {
                            Status = MeshBooleanOperator.DoBoolean(out outputPolyFace, meshElem1.Polyface, polyFaces, booleanMethod);
                        }
                        catch
                        {
                        }

                        // Success needs both a positive status and an output mesh.
                        if (Status > 0 && outputPolyFace != null)
                            opResult = new SurfaceElementResult(new MeshElement(outputPolyFace), Status);

                        if(opResult != null && opResult.GetElement() != null )
                        {
                            MeshSurfaceEntity boolReusltEntity = MeshSurfaceEntity.Create(opResult.GetElement() as MeshElement);

                            // The boolean mesh is not kept as terrain; only its boundaries are
                            // used, as voids in a clone of the input terrain.
                            this.m_currentDTM = dtm.Clone();
                            this.GetBooleanDTM(this.m_currentDTM, boolReusltEntity);
                        }
                    }
                    /// <summary>
                    /// Follows the same steps as the name-set overload, taking the surfaces from a
                    /// list instead.
                    /// </summary>
                    public override void Boolean(List<SurfaceEntity> meshEntList, SurfaceEntityBooleanMethod booleanMethod)
                    {
                        IList<PolyfaceHeader> polyFaces = new List<PolyfaceHeader>();
                        SurfaceElementResult opResult = null;

                        foreach (SurfaceEntity s in meshEntList)
                        {
                            SurfaceEntity meshSurface = s;
                            if (meshSurface is MeshSurfaceEntity)
                                polyFaces.Add((meshSurface as MeshSurfaceEntity).Surface.Polyface);
                        }
                        DTM dtm = m_currentDTM;// Apply on already updated @this.m_currentDTM 

                        if (null == dtm)
                            dtm = this.m_dtmEntity.DTM;

                        MeshElement meshElem1 = new MeshElement(CivilDTM.CreatePolyface(dtm));

                        PolyfaceHeader outputPolyFace = null;
                        int Status = 0;

                        try
                        {
                            Status = MeshBooleanOperator.DoBoolean(out outputPolyFace, meshElem1.Polyface, polyFaces, booleanMethod);
                        }
                        catch
                        {
                        }

                        if (Status > 0 && outputPolyFace != null)
                            opResult = new SurfaceElementResult(new MeshElement(outputPolyFace), Status);

                        if (opResult != null && opResult.GetElement() != null)
                        {
                            MeshSurfaceEntity boolReusltEntity = MeshSurfaceEntity.Create(opResult.GetElement() as MeshElement);

                            this.m_currentDTM = dtm.Clone();
                            this.GetBooleanDTM(this.m_currentDTM, boolReusltEntity);
                        }
                    }

                    /// <summary>
                    /// Returns null when no clip or boolean has produced a result. Otherwise the
                    /// new entity wraps m_currentDTM through Create(DTM), which does not call
                    /// Clone(). It takes the original entity's GeometricSpace and is marked as that
                    /// entity's representation.
                    /// </summary>
                    public override SurfaceEntity GetBooleanSurfaceEntity()
                    {
                        if (m_currentDTM != null)
                        {
                            DTMEntity x = DTMEntity.Create(m_currentDTM);
                            x.GeometricSpace = m_dtmEntity.GeometricSpace;
                            x.SetRepresentionOf(m_dtmEntity);

                            return x;
                        }

                        return null;
                    }

                    /// <summary>
                    /// Has no effect when there is no result. Otherwise the target, cast to
                    /// DTMEntity, receives the result through AssignGeometry, so a Clone() of the
                    /// wrapping element is what gets assigned.
                    /// </summary>
                    public override void AssignBooleanResultToSurfaceEntity(
                         SurfaceEntity surfaceEntity)
                    {
                        if (m_currentDTM != null)
                        {
                            (surfaceEntity as DTMEntity).AssignGeometry(new DTMElement(m_currentDTM));
                            surfaceEntity.SetRepresentionOf(m_dtmEntity);
                        }
                    }

                    public override bool HasClip
                    {
                        get { return m_currentDTM != null; }
                    }

                    /// <summary>
                    /// Reports 0, whatever happened in Clip or Boolean.
                    /// </summary>
                    public override int ClippingStatus
                    {
                        get { return 0; }
                    }

                    /// <summary>
                    /// Builds the entity the same way as GetBooleanSurfaceEntity, without first
                    /// testing m_currentDTM for null.
                    /// </summary>
                    public override SurfaceEntity GetClippedSurfaceEntity()
                    {
                        DTMEntity x = DTMEntity.Create(m_currentDTM);
                        x.GeometricSpace = m_dtmEntity.GeometricSpace;
                        x.SetRepresentionOf(m_dtmEntity);

                        return x;
                    }

                    /// <summary>
                    /// Unlike AssignBooleanResultToSurfaceEntity, this goes through AssignDTM, with
                    /// no Clone() call and no null test. AssignDTM does nothing if the target
                    /// already holds this DTM.
                    /// </summary>
                    public override void AssignResultToSurfaceEntity(SurfaceEntity surfaceEntity)
                    {
                        (surfaceEntity as DTMEntity).AssignDTM(m_currentDTM);
                        surfaceEntity.SetRepresentionOf(m_dtmEntity);
                    }

                    public override IList<DTMFeatureId> DTMFeaturedIds
                    {
                        get
                        {
                            return m_dtmFeaturedIds;
                        }
                    }
                    #endregion

                }

                #endregion
            }
        }
    }
}
