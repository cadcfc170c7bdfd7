/*
 * Models a plan-view linear entity that, beyond its own 2D geometry, links to an active 3D linear
 * entity, to 3D linear entities tagged by ProfileType, to section, superelevation and associated
 * spaces, and to stationing and key station lists, all held in holders and lists. 3D geometry is
 * either driven by an Active3dRule set through the SetActiveProfileEntity methods, or pushed in by
 * SetActive3dGeometry and SetTaggedLinear3dGeometry. Those two create missing 3D entities from a
 * template or a factory and, when intervals exist, give the parent a complex and each interval its
 * own piece. An entity generated from 3D refuses editing and intervals, and routes embedding,
 * deletion and root relations through its active 3D entity. TransposeGeometryContext copies an
 * entity into a target space and reverses the copies, while TaggedLinear3dReferenceAccessor stores
 * the tag-to-3D mapping as qualified references over m_tagged3dLinearList.
 */
namespace Bentley.RalmeNo.GeometryModel {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using Bentley.RalmeNo.GeometryModel.ContentManagement;
    using Bentley.RalmeNo.LinearGeometry;
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;
    using Bentley.RalmeNo.Objects.Data;
    using Bentley.RalmeNo.Objects.RuleManagement;
    using Bentley.ECObjects.Instance;
    using Bentley.ECObjects.Schema;
    using Bentley.GeometryNET;

    /// <summary>
    /// This class defines a linear entity object which contain a 
    /// LinearElement geometry. </summary>
    public class LinearEntity2dInPlan : LinearEntity2d, IDTMByElementRuleReferencedEntity {
        /// <summary>
        /// Holds the StationingEntity. AddStationing fills it only while it is empty,
        /// ReplaceStationing overwrites it, and an interval's StationingEntity property reads its
        /// base entity's holder instead of this one.
        /// </summary>
        private IObjectHolder m_stationingEntityHolder = new ObjectHolder();
        /// <summary>
        /// Holds the active LinearEntity3d. It is read through ActiveLinearEntity3d, filled by
        /// SetActiveLinearEntity3d and emptied by RemoveActiveLinearEntity3d.
        /// </summary>
        private IObjectHolder m_activeLinEnt3dEntityHolder = new ObjectHolder();
        /// <summary>
        /// Holds the current Active3dRule or null. Finding an Active3dByExisting3dRule here is one
        /// of the two conditions that make IsGeneratedFrom3d true.
        /// </summary>
        private IObjectHolder m_active3dRuleHolder = new ObjectHolder();
        /// <summary>
        /// Untyped lists: the typed enumerators below cast each item as they yield it, so an item
        /// of another type throws InvalidCastException only when enumeration reaches it.
        /// </summary>
        private IList m_sectionSpaceList;
        private IList m_superElevationSpaceList;
        private IList m_associatedSpaceList;
        /// <summary>
        /// Backing store for the tagged 3D references. The accessor in m_tagged3dLinears reads this
        /// field through a delegate on each call, so a list assigned later through
        /// TaggedLinearEntity3dList is what it then sees.
        /// </summary>
        private IListWithProperties m_tagged3dLinearList;
        /// <summary>
        /// Assigned only in Init. The constructor that takes only assignSyncId does not call Init,
        /// so for such instances this accessor stays null.
        /// </summary>
        [DoNotCopy]
        private TaggedLinear3dReferenceAccessor m_tagged3dLinears;
        /// <summary>
        /// Holds TaggedLinear3dByPlanProfileRule items; GetTagged3dRule returns the first one whose
        /// Tag matches.
        /// </summary>
        private IList m_taggedLinearEntity3dRules;
        /// <summary>
        /// Starts empty; AddKeyStationList creates the KeyStationListNameSet on first use.
        /// </summary>
        private IObjectHolder m_keyStationListNameSetHolder = new ObjectHolder();
        /// <summary>
        /// Enumerated by GetDTMRules, which casts each item to DTMEntityByElementsRule.
        /// </summary>
        private IList m_dtmPropertiesLink = new ArrayList();

        /// <summary>
        /// Creates an instance of the LinearEntity2dInPlan class. 
        /// </summary>
        protected LinearEntity2dInPlan():base(false) {
            Init();
        }

        /// <summary>
        /// Creates an instance of the LinearEntity2dInPlan class. 
        /// </summary>
        internal static LinearEntity2dInPlan Create() {
            return new LinearEntity2dInPlan();
        }

        /// <summary>
        /// Internal overrides with empty bodies; an internal member can only be overridden from
        /// inside this assembly.
        /// </summary>
        internal override void DoNotInheritFromLinearEntityInAnOutsideAssembly() {
        }

        internal override void DoNotInheritFromLinearEntity2dInAnOutsideAssembly() {
        }

        /// <summary>
        /// These internal properties expose the raw backing lists and holders. Each setter replaces
        /// the object outright, so code still holding the previous list or holder no longer sees
        /// this entity's later changes.
        /// </summary>
        internal IList SectionSpaceList {
            get { return m_sectionSpaceList; }
            set { m_sectionSpaceList = value; }
        }

        internal IList TaggedLinearEntity3dRuleList {
            get { return m_taggedLinearEntity3dRules; }
            set { m_taggedLinearEntity3dRules = value; }
        }

        internal IListWithProperties TaggedLinearEntity3dList {
            get { return m_tagged3dLinearList; }
            set { m_tagged3dLinearList = value; }
        }

        internal IList SuperElevationSpaceList {
            get { return m_superElevationSpaceList; }
            set { m_superElevationSpaceList = value; }
        }

        internal IList AssociatedSpaceList {
            get { return m_associatedSpaceList; }
            set { m_associatedSpaceList = value; }
        }

        internal IObjectHolder Active3dRuleHolder {
            get { return m_active3dRuleHolder; }
            set { m_active3dRuleHolder = value; }
        }

        internal IObjectHolder ActiveLinearEntity3dHolder {
            get { return m_activeLinEnt3dEntityHolder; }
            set { m_activeLinEnt3dEntityHolder = value; }
        }
        
        internal IObjectHolder StationingEntityHolder {
            get { return m_stationingEntityHolder; }
            set { m_stationingEntityHolder = value; }
        }

        internal IObjectHolder KeyStationListNameSetHolder {
            get { return m_keyStationListNameSetHolder; }
            set { m_keyStationListNameSetHolder = value; }
        }

        internal IList DTMPropertiesLink {
            get { return m_dtmPropertiesLink; }
            set { m_dtmPropertiesLink = value; }
        }

        /// <summary>
        /// Gets the linear element that is the base geometry of
        /// the linear entity. </summary>
        /// <value>
        /// The linear element is the base geometry of the linear entity.</value>
        public override LinearElement BaseGeometry {
            get { 
                return base.BaseGeometry;
            }
        }

        /// <summary>
        /// This constructor should not be used directly. Use LinearEntity2dInPlanFactory instead. </summary>
        /// <param name="assignSyncId"></param>
        protected LinearEntity2dInPlan(bool assignSyncId) : base(assignSyncId) {
            m_sectionSpaceList = new ArrayList();
            m_associatedSpaceList = new ArrayList();
        }

        /// <summary>
        /// This constructor should not be used directly. Use LinearEntity2dInPlanFactory instead. </summary>
        /// <param name="LinearElement"></param>
        protected LinearEntity2dInPlan(LinearElement linearElement) : this(linearElement, true) {
        }

        /// <summary>
        /// Replaces the lists set by the field initializers and builds the tagged accessor over the
        /// new tagged list.
        /// </summary>
        private void Init() {
            m_tagged3dLinearList = new ArrayListWithProperties();
            // The anonymous delegate reads m_tagged3dLinearList each time it is invoked, not once,
            // so the accessor follows any later replacement of that field.
            m_tagged3dLinears = TaggedLinear3dReferenceAccessor.Create(
                this, delegate { return m_tagged3dLinearList; });
            this.m_sectionSpaceList = new ArrayList();
            this.m_superElevationSpaceList = new ArrayList();
            this.m_associatedSpaceList = new ArrayList();
            this.m_taggedLinearEntity3dRules = new ArrayList();
        }

        /// <summary>
        /// This constructor should not be used directly. Use LinearEntity2dInPlanFactory instead. </summary>
        /// <param name="LinearElement"></param>
        /// <param name="assignChordDefinedFlag"></param>
        protected LinearEntity2dInPlan(LinearElement linearElement, bool assignChordDefinedFlag) : base(linearElement, assignChordDefinedFlag) {
            Init();
        }

        /// <summary>
        /// Creates a copy which will be a LinearEntity2dInPlanShadow.
        /// </summary>
        public LinearEntity2dInPlan CreateShadow(IList<GeometricEntity> dependents) {
            LinearEntity2dInPlanShadow result = new LinearEntity2dInPlanShadow(this);
            if (this.IntervalDefinitionRule != null) {
                foreach (IntervalMarkerDefinitionRuleInterest interest 
                         in this.IntervalDefinitionRule.GetReferenceIntervalMarkerDefinitionRuleInterests()) {
                    GeometricEntity ge = interest.Entity as GeometricEntity;
                    if (ge != null && dependents.Contains(ge)) {
                        result.AddIntervalMarkerDefinitionRuleInterest(interest);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Creates a LinearEntity2dInPlan for a given LinearElement. </summary>
        /// <param name="LinearElement"></param>
        internal static LinearEntity2dInPlan Create(LinearElement linearGeometry) {
            return new LinearEntity2dInPlan(linearGeometry);
        }

        /// <summary>
        /// Creates a LinearEntity2dInPlan for a given LinearElement. </summary>
        /// <param name="LinearElement"></param>
        internal static LinearEntity2dInPlan Create(LinearElement linearGeometry,bool assignChordDefinedFlag) {
            return new LinearEntity2dInPlan(linearGeometry,assignChordDefinedFlag);
        }
        /// <summary>
        /// Test entity type for matching an ApplicationFeatureDefintion Target.Entity type or base type. </summary>
        public override Type ApplicationFeatureDefinitionType {
            get {
                return typeof(LinearApplicationObjectSettings);
            }
        }

        /// <summary>
        /// Wraps the base call so the iterator in GetEntitiesThatWillBeDeletedWithMe can reach the
        /// base implementation without using base inside its own iterator body.
        /// </summary>
        IEnumerable<Entity> BaseGetEntitiesThatWillBeDeletedWithMe() {
            return base.GetEntitiesThatWillBeDeletedWithMe();
        }
        
        /// <summary>
        /// Returns true if this linear entity is generated from a linear entity 3d by the outside api assembly
        /// </summary>
        public bool IsGeneratedFrom3d {
            get {
                return GeometricRule is LinElemByLinEnt3dRule || m_active3dRuleHolder.ObjectReference is Active3dByExisting3dRule;
            }
        }
        
        /// <summary>
        /// When generated from 3D, takes the master parent component of RepresentationOf if that is
        /// a GeometricEntity. Otherwise, or when RepresentationOf is not a GeometricEntity, it uses
        /// the base result.
        /// </summary>
        internal override GeometricComponent MasterParentComponent {
            get {                
                if (IsGeneratedFrom3d) {
                    GeometricEntity geomEntity = RepresentationOf as GeometricEntity;
                    if (geomEntity != null)
                        return geomEntity.MasterParentComponent;
                }
                return base.MasterParentComponent;
            }
        }
        
        /// <summary>
        /// Returns true if Interval can be added to this geometric entity.
        /// </summary>
        public override bool SupportsIntervals {
            get {
                if(!base.SupportsIntervals)
                    return false;
                return !IsGeneratedFrom3d;
            }
        }
        
        /// <summary>
        /// Returns true if the geometry of the LinearEntity doesnt come from a LinearEntity3d
        /// Allow to test if the geometry can be edited.
        /// </summary>
        public override bool IsEditable {
            get {
                if(!base.IsEditable)
                    return false;
                return !IsGeneratedFrom3d;
            }
        }
        
        /// <summary>
        /// Gets the list of the entities that will be deleted when this entity is deleted </summary>
        /// <returns></returns>
        public override IEnumerable<Entity> GetEntitiesThatWillBeDeletedWithMe() {
            foreach(Entity entity in BaseGetEntitiesThatWillBeDeletedWithMe())
                yield return entity;
           
            if(!IsGeneratedFrom3d && ActiveLinearEntity3d != null)
                yield return ActiveLinearEntity3d;
        }

        /// <summary>
        /// Overriders
        /// </summary>
        override protected Entity ParentForEmbedding{
            get{
                if(IsGeneratedFrom3d)
                    return ActiveLinearEntity3d;
                else
                    return base.ParentForEmbedding;
            }
        }
        
        /// <summary>
        /// Create a copy of the linear entity.
        /// This copy will have the same entity class and geometry class but 
        /// no rule will be created
        /// </summary>
        public override LinearEntity2d ShallowCopy() {
            return new LinearEntity2dInPlan(this.BaseGeometry.Clone()) { GeometryClass=this.GeometryClass, State=this.State, GeometricSpace = this.GeometricSpace };
        }

        /// <summary>
        /// Yields the section space list in stored order, casting each item to SectionSpace.
        /// </summary>
        public IEnumerable<SectionSpace> SectionSpaces {
            get{
                foreach(SectionSpace space in m_sectionSpaceList) {
                    yield return space;
                }
            }
        }
        
        public IEnumerable<SuperElevationSpace> SuperElevationSpaces {
            get{
                foreach(SuperElevationSpace space in m_superElevationSpaceList) {
                    yield return space;
                }
            }
        }
        
        /// <summary>
        /// Reads the associated space list directly, so it needs that list to be non-null.
        /// </summary>
        public bool HasAssociatedSpaces {
            get{
                return m_associatedSpaceList.Count > 0;
            }
        }

        public IEnumerable<LinearAssociatedSpace> AssociatedSpaces {
            get{
                foreach(LinearAssociatedSpace space in m_associatedSpaceList) {
                    yield return space;
                }
            }
        }

        /// <summary>
        /// Gets the StationingEntity for this instance. Returns null if not defined. </summary>
        /// <value>The the StationingEntity for this instance.</value>
        public virtual StationingEntity StationingEntity{
            get {
                if(BaseLinearEntity2d != null) {
                    return (StationingEntity)(BaseLinearEntity2d as LinearEntity2dInPlan).StationingEntityHolder.ObjectReference;
                }
                return (StationingEntity)StationingEntityHolder.ObjectReference;
            }
        }
        
        /// <summary>
        /// Returns null when there is no template. Otherwise it clones the template and gives the
        /// clone the given geometry, or, when geometry is null, a placeholder line from (0,0,0) to
        /// (1,0,0) with State UnDefined.
        /// </summary>
        private static LinearEntity3d CreateLinearEntity3d(LinearElement geometry,LinearEntity3d templateElement) {
            if(templateElement == null)
                return null;
            LinearEntity3d e3d = templateElement.Clone() as LinearEntity3d;
            if(geometry == null) {
                // Placeholder geometry, so the new entity always has some geometry even when no
                // element was supplied.
                DPoint3d[] tabPoints = new DPoint3d[2];
                tabPoints[0] = new DPoint3d(0, 0, 0);
                tabPoints[1] = new DPoint3d(tabPoints[0].X + 1, tabPoints[0].Y, tabPoints[0].Z);
                LinearElement lstring = new LineString3d(tabPoints);
                e3d.AssignGeometryNoClone(lstring);
                e3d.State = Bentley.RalmeNo.GeometryModel.State.UnDefined;
            } else
                e3d.AssignGeometryNoClone(geometry);
            return e3d;
        }
        
        /// <summary>
        /// Factory variant: returns null without a factory. With null geometry it builds a
        /// placeholder line from (0,0,0) to (1,1,1), which differs from the template variant's
        /// line, and marks the result UnDefined.
        /// </summary>
        private static LinearEntity3d CreateLinearEntity3d(LinearElement geometry,ILinearEntity3dFactory factory) {
            if(factory == null)
                return null;
            if(geometry == null) {
                DPoint3d[] tabPoints = new DPoint3d[2];
                tabPoints[0].X = 0;
                tabPoints[0].Y = 0;
                tabPoints[0].Z = 0;
                tabPoints[1].X = 1;
                tabPoints[1].Y = 1;
                tabPoints[1].Z = 1;
                LinearElement lstring = new LineString3d(tabPoints);
                LinearEntity3d e3d = factory.CreateLinearEntity3d(lstring);
                e3d.State = Bentley.RalmeNo.GeometryModel.State.UnDefined;
                return e3d;
            } else
                return factory.CreateLinearEntity3d(geometry);
        }
        
        /// <summary>
        /// The caller must pass a non-null entity. Null geometry only sets State to UnDefined and
        /// leaves the existing geometry in place. Non-null geometry sets Valid, assigns the
        /// geometry and GeometryClass Normal if none exists yet, and then reassigns only when the
        /// stored geometry is not Equal to the new one. The element is handed over without a Clone
        /// call here.
        /// </summary>
        private void SetLinearEntity3dGeometry(LinearEntity3d l3d,LinearElement geometry) {
            if(geometry == null) {
                l3d.State = Bentley.RalmeNo.GeometryModel.State.UnDefined;
            } else {
                l3d.State = Bentley.RalmeNo.GeometryModel.State.Valid;
                if(l3d.BaseGeometry == null) {
                    l3d.AssignGeometryNoClone(geometry);
                    l3d.GeometryClass = GeometryClass.Normal;
                }
                if(!l3d.BaseGeometry.Equals(geometry)) {
                    l3d.AssignGeometryNoClone(geometry);
                }
            }
        }
        private void SetActiveLinearEntity3dGeometry(LinearElement geometry) {
            SetLinearEntity3dGeometry(ActiveLinearEntity3d, geometry);
        }
        
        private void SetTaggedLinearEntity3dGeometry(ProfileType tag, LinearElement geometry) {
            SetLinearEntity3dGeometry(GetTaggedLinearEntity3d(tag), geometry);
        }

        /// <summary>
        /// Skips null entries, flattens each LinearComplex into its sub-elements without cloning
        /// them, and clones every other element. For example, [A, complex(B,C), null] gives a
        /// LinearComplex of clone(A), B and C. A single surviving element is returned by itself,
        /// not wrapped, and no survivors gives null.
        /// </summary>
        private LinearElement CreateComplexFromElements(IList<LinearElement> elements) {
            List<LinearElement> listOfGeometry3d = new List<LinearElement>();
            foreach(LinearElement element in elements) {
                if(element == null) continue;
                LinearComplex lc = element as LinearComplex;
                if(lc != null)
                    foreach(LinearElement e in lc.GetSubLinearElements())
                        listOfGeometry3d.Add(e);
                else
                    listOfGeometry3d.Add(element.Clone());
            }

            if(listOfGeometry3d.Count > 1) {
                return new LinearComplex(listOfGeometry3d.ToArray());
            } else {
                if(listOfGeometry3d.Count == 1)
                    return listOfGeometry3d[0];
            }
            return null;
        }
        /// <summary>
        /// Creation must come first so SetActiveLinearEntity3dGeometry has a target. With a null
        /// element, creation yields the placeholder and the following call keeps State UnDefined;
        /// with an element, the entity ends up Valid. If the factory is null, creation yields null
        /// and SetActiveLinearEntity3d receives null.
        /// </summary>
        private void SetActive3dGeometryAndCreateIfDontExist(LinearElement element, ILinearEntity3dFactory factory) {
            if(this.ActiveLinearEntity3d == null) {
                SetActiveLinearEntity3d(CreateLinearEntity3d(element, factory));
            }
            SetActiveLinearEntity3dGeometry(element);
        }
        
        /// <summary>
        /// Same sequence as the factory overload, except that a missing entity is cloned from the
        /// template.
        /// </summary>
        private void SetActive3dGeometryAndCreateIfDontExist(LinearElement element, LinearEntity3d template) {
            if(this.ActiveLinearEntity3d == null) {
                SetActiveLinearEntity3d(CreateLinearEntity3d(element, template));
            }
            SetActiveLinearEntity3dGeometry(element);
        }
        /// <summary>
        /// Tagged counterpart: looks up the entity by tag, creates and registers one under that tag
        /// if it is missing, then applies the geometry.
        /// </summary>
        private void SetTaggedLinear3dGeometryAndCreateIfDontExist(ProfileType tag, LinearElement element, ILinearEntity3dFactory factory) {
            if(this.GetTaggedLinearEntity3d(tag) == null) {
                SetTaggedLinearEntity3d(tag, CreateLinearEntity3d(element, factory));
            }
            SetTaggedLinearEntity3dGeometry(tag, element);
        }
        private void SetTaggedLinear3dGeometryAndCreateIfDontExist(ProfileType tag, LinearElement element, LinearEntity3d template) {
            if(this.GetTaggedLinearEntity3d(tag) == null) {
                SetTaggedLinearEntity3d(tag, CreateLinearEntity3d(element, template));
            }
            SetTaggedLinearEntity3dGeometry(tag, element);
        }

        /// <summary>
        /// Without intervals, only listOf3d[0] is used, so the list needs at least one entry and
        /// later entries are ignored. With intervals, the parent gets a complex of all entries.
        /// Each interval with non-zero length then takes the next entry, or null once the list runs
        /// out. For example, intervals of lengths [10, 0, 5] with [A, B] give A to the first, skip
        /// the second, and give B to the third.
        /// </summary>
        internal void SetActive3dGeometry(IList<LinearElement> listOf3d,ILinearEntity3dFactory factory) {
            if(this.IntervalDefinition == null) {
                SetActive3dGeometryAndCreateIfDontExist(listOf3d[0], factory);
                return;
            }
            SetActive3dGeometryAndCreateIfDontExist(CreateComplexFromElements(listOf3d), factory);
            // Must follow the create step, because SetActiveLinearEntity3d resets a newly created
            // entity to GeometryClass Normal.
            this.SetLinearEntity3dToConstruction();

            int i = 0;
            foreach(LinearEntity2dInPlan item in this.Intervals) {
                if(item.Geometry.Length > 0) {
                    // The interval receives the list element itself, while the parent's complex
                    // holds clones of non-complex elements, so the two do not share an object. A
                    // missing interval entity is cloned from the parent's active 3D entity.
                    item.SetActive3dGeometryAndCreateIfDontExist(i < listOf3d.Count ? listOf3d[i] : null, this.ActiveLinearEntity3d);
                    i++;
                }
            }
        }
        /// <summary>
        /// Tagged counterpart of the factory overload above, with the same rules: first entry only
        /// without intervals, and a complex on the parent plus one entry per non-zero-length
        /// interval with intervals.
        /// </summary>
        internal void SetTaggedLinear3dGeometry(ProfileType tag, IList<LinearElement> listOf3d, ILinearEntity3dFactory factory) {
            if(this.IntervalDefinition == null) {
                SetTaggedLinear3dGeometryAndCreateIfDontExist(tag, listOf3d[0], factory);
                return;
            }
            SetTaggedLinear3dGeometryAndCreateIfDontExist(tag, CreateComplexFromElements(listOf3d), factory);
            this.SetLinearEntity3dToConstruction();

            int i = 0;
            foreach(LinearEntity2dInPlan item in this.Intervals) {
                if(item.Geometry.Length > 0) {
                    item.SetTaggedLinear3dGeometryAndCreateIfDontExist(tag, i < listOf3d.Count ? listOf3d[i] : null, this.ActiveLinearEntity3d);
                    i++;
                }
            }
        }

        /// <summary>
        /// Sets the LinearElement of the LinearEntity3d whose this entity is 
        /// the representation. If the list is null set geometry to null.
        /// if the LinearEntity3d representation intervals then one LinearEntity2dInPlan 
        /// representation by interval must be provided.
        /// Creates LinearEntity3d automatically if they don't exist by creating LinearEntity3d from
        /// the default template or by using the factory if the template is unavailable.
        /// </summary>
        /// <param name="listOf3d">The list of LinearElement composing the 3d geometry. </param>
        internal void SetActive3dGeometry(IList<LinearElement> listOf3d) {
            LinearEntity3d template = ActiveLinearEntity3d;
            foreach(LinearEntity2dInPlan interval in this.IntervalsInPool)
                interval.SetLinearEntity3dToConstruction();
            if(listOf3d!=null)
                SetActive3dGeometry(listOf3d,template);
        }
        /// <summary>
        /// Tagged counterpart: the template is the entity already registered under the tag, and
        /// pooled intervals have their tagged entity set to Construction first.
        /// </summary>
        internal void SetTaggedLinear3dGeometry(ProfileType tag, IList<LinearElement> listOf3d) {
            LinearEntity3d template = GetTaggedLinearEntity3d(tag);
            foreach(LinearEntity2dInPlan interval in this.IntervalsInPool)
                interval.SetTaggedLinearEntity3dToConstruction(tag);
            if(listOf3d!=null)
                SetTaggedLinear3dGeometry(tag,listOf3d,template);
        }
        /// <summary>
        /// Does nothing when there is no active 3D entity.
        /// </summary>
        private void SetLinearEntity3dToConstruction() {
            if(ActiveLinearEntity3d != null)
                ActiveLinearEntity3d.GeometryClass = GeometryClass.Construction;
        }
        private void SetTaggedLinearEntity3dToConstruction(ProfileType tag) {
            LinearEntity3d e3d = GetTaggedLinearEntity3d(tag);
            if(e3d != null)
                e3d.GeometryClass = GeometryClass.Construction;
        }

        /// <summary>
        /// The parent gets the single entry itself, a complex of several entries, or null for a
        /// null or empty list. Unlike the factory overload, intervals are matched by position with
        /// no length filter. With a one-entry list, only the first interval gets an element, and it
        /// is a clone, so parent and interval do not share it. For example, [A] with three
        /// intervals gives the parent A, the first interval clone(A), and the other two null, which
        /// leaves them UnDefined.
        /// </summary>
        internal void SetActive3dGeometry(IList<LinearElement> listOf3d, LinearEntity3d template ) {
            LinearElement element = null;
            if(listOf3d != null && listOf3d.Count > 0) {
                if(listOf3d.Count == 1) {
                    element = listOf3d[0];
                } else {
                    element = CreateComplexFromElements(listOf3d);
                }
            }
            SetActive3dGeometryAndCreateIfDontExist(element, template);
            if(this.IntervalDefinition != null) {
                this.SetLinearEntity3dToConstruction();
                int i = 0;
                foreach(LinearEntity2dInPlan item in this.Intervals) {
                    if(listOf3d!=null && listOf3d.Count>0 && i<listOf3d.Count) {
                        element = listOf3d[i];
                        if(listOf3d.Count==1 && element!=null)
                            element = element.Clone();
                        item.SetActive3dGeometryAndCreateIfDontExist(element, template);
                    } else
                        item.SetActive3dGeometryAndCreateIfDontExist(null,template);

                    i++;
                }
            }
        }

        /// <summary>
        /// Tagged counterpart of the template overload, pairing intervals with list entries by
        /// position in the same way and setting the parent's tagged entity to Construction.
        /// </summary>
        internal void SetTaggedLinear3dGeometry(ProfileType tag, IList<LinearElement> listOf3d, LinearEntity3d template ) {
            LinearElement element = null;
            if(listOf3d != null && listOf3d.Count > 0) {
                if(listOf3d.Count == 1) {
                    element = listOf3d[0];
                } else {
                    element = CreateComplexFromElements(listOf3d);
                }
            }
            SetTaggedLinear3dGeometryAndCreateIfDontExist(tag,element, template);
            if(this.IntervalDefinition != null) {
                this.SetTaggedLinearEntity3dToConstruction(tag);
                int i = 0;
                foreach(LinearEntity2dInPlan item in this.Intervals) {
                    if(listOf3d!=null && listOf3d.Count>0 && i<listOf3d.Count) {
                        element = listOf3d[i];
                        if(listOf3d.Count==1 && element!=null)
                            element = element.Clone();
                        item.SetTaggedLinear3dGeometryAndCreateIfDontExist(tag,element, template);
                    } else
                        item.SetTaggedLinear3dGeometryAndCreateIfDontExist(tag,null,template);

                    i++;
                }
            }
        }

        /// <summary>
        /// Gets the LinearEntity3d that has been generated to match this entity. </summary>
        public virtual LinearEntity3d ActiveLinearEntity3d{
            get{
                return (LinearEntity3d)ActiveLinearEntity3dHolder.ObjectReference;
            }
        }

        /// <summary>
        /// Gets the LinearEntity3d that has been generated to match this entity. </summary>
        public LinearEntity3d GetTaggedLinearEntity3d(ProfileType tag) {
            return m_tagged3dLinears.GetFromTag(tag);
        }

        /// <summary>
        /// Only empties the holder; the 3D entity itself is not marked for deletion here.
        /// </summary>
        internal void RemoveActiveLinearEntity3d() {
            ActiveLinearEntity3dHolder.ObjectReference = null;
        }

        /// <summary>
        /// Intervals made the parent's 3D entity Construction, so it is restored to Normal once
        /// they are removed.
        /// </summary>
        public override void RemoveIntervals() {
            base.RemoveIntervals();
            if(ActiveLinearEntity3d!=null)
                ActiveLinearEntity3d.GeometryClass = GeometryClass.Normal;
        }
        /// <summary>
        /// Links the 3D entity back to this one unless it is this entity's feature provider. It
        /// then forces GeometryClass Normal before storing it, so callers that want Construction
        /// must set it afterwards.
        /// </summary>
        private void SetActiveLinearEntity3d(LinearEntity3d value) {
            if(this.GetFeatureProvider() != value)
                value.SetRepresentionOf(this);
            value.GeometryClass = GeometryClass.Normal;
            ActiveLinearEntity3dHolder.ObjectReference = value;
        }
        /// <summary>
        /// Appends without removing an existing entry for the same tag. The CreateIfDontExist
        /// helpers call it only when the tag is unused; a duplicate would be hidden because
        /// GetFromTag returns the first match.
        /// </summary>
        private void SetTaggedLinearEntity3d(ProfileType tag,LinearEntity3d value) {
            if(this.GetFeatureProvider() != value)
                value.SetRepresentionOf(this);
            value.GeometryClass = GeometryClass.Normal;
            m_tagged3dLinears.Add(value, tag);
        }
        /// <summary>
        /// Gets the base 3d geometry of the linear entity. If the Linear entity has intervals then
        /// the interval's geomtries are returned as a complex. and if the active3dRule
        /// is valid.
        /// </summary>
        /// <value>The base 3d geometry.</value>
        public virtual LinearElement ActiveLinearEntity3dValidBaseGeometry {
            get {
                if(this.IntervalDefinition == null) {
                    if(ActiveLinearEntity3d!=null && ActiveLinearEntity3d.State==State.Valid)
                        return ActiveLinearEntity3d.BaseGeometry;
                } else {
                    List<LinearElement> element = new List<LinearElement>();
                    foreach(LinearEntity2dInPlan interval in Intervals) {
                        if(interval.ActiveLinearEntity3dValidBaseGeometry != null)
                            element.Add(interval.ActiveLinearEntity3dValidBaseGeometry);
                    }
                    if(element.Count == 1)
                        return element[0];
                    else if(element.Count > 1)
                        return new LinearComplex(element.ToArray());
                    else
                        return null;
                }

                return null;
            }
        }
        
        /// <summary>
        /// Returns the profile of the current Active3dRule, or null when the holder is empty.
        /// </summary>
        public virtual ProfileEntity ActiveProfileEntity {
            get {
                if(this.m_active3dRuleHolder.ObjectReference != null) {
                    return (m_active3dRuleHolder.ObjectReference as Active3dRule).ActiveProfileEntity;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the profile defining the grade of the linear entity</summary>
        public virtual ProfileElement ActiveProfileGeometry {
            get {
                if(ActiveProfileEntity != null) {
                    if(ActiveProfileEntity.State == State.Valid)
                        return ActiveProfileEntity.ProfileGeometry;
                } else if(BaseLinearEntity2d != null) {
                    LinearEntity2dInPlan LE = BaseLinearEntity2d as LinearEntity2dInPlan;
                    if((LE.ActiveProfileEntity != null) && (LE.ActiveProfileEntity.State == State.Valid))
                        return LE.GetProfileForIntervalExtent(this, LE.ActiveProfileEntity, true);
                }
                return null;
            }
        }

        /// <summary>
        /// Unlike ActiveProfileGeometry, this never falls back to the base entity's profile.
        /// </summary>
        internal virtual ProfileElement ActiveProfileBaseGeometry {
            get {
                if((ActiveProfileEntity != null) && (ActiveProfileEntity.State == State.Valid))
                    return ActiveProfileEntity.ProfileGeometry;
                return null;
            }
        }

        /// <summary>
        /// Returns null, not an empty sequence, when there is no active profile.
        /// </summary>
        internal virtual IEnumerable<LinearElement> ActiveProfileIntervalGeometry {
            get {
                if(ActiveProfileEntity != null) {
                    return ActiveProfileEntity.GetIntervalGeometry();
                }
                return null;
            }
        }

         internal virtual ProfileElement ActiveProfileBaseIntervalExtendedGeometry {
            get {
                if(ActiveProfileEntity != null) {
                     return ActiveProfileEntity.BaseProfileIntervalExtendedGeometry;
                }
                return null;
            }
        }
        
        /// <summary>
        /// Gets the active LinearPointCollection </summary>
        public virtual LinearPointCollection ActiveLinearPointCollection{
            get{
                if(this.m_active3dRuleHolder.ObjectReference != null) {
                    return (m_active3dRuleHolder.ObjectReference as Active3dRule).GetLinearPointCollection();
                }
                return null;
            }
        }
        
        /// <summary>
        /// Gets the active CompoundElement </summary>
        public virtual CompoundElement ActiveCompoundElement{
            get{
                if(this.m_active3dRuleHolder.ObjectReference != null) {
                    return (m_active3dRuleHolder.ObjectReference as Active3dRule).CompoundElement;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the Geometry for the ActiveProfileBase </summary>
        public virtual ProfileElement GetMasterProfileGeometry(ProfileElement masterGeometry) {
            return masterGeometry;
        }

        /// <summary>
        /// Gets the LongSectionSpace defined for this geometric entity or null if there none. </summary>
        /// <value>
        /// The LongSectionSpace that a LinearEntity2dInPlan has a longitudinal feature with or null if there is no LongSectionSpace for that object</value>
        public LongSectionSpace LongSectionSpace {
            get {
                foreach(SectionSpace section in this.SectionSpaces) {
                    if(section is LongSectionSpace)
                        return section as LongSectionSpace;
                }
                return null;
            }
        }

        /// <summary>
        /// Gets the SuperElevationSpace </summary>
        public SuperElevationSpace SuperElevationSpace {
            get {
                foreach(SuperElevationSpace space in this.SuperElevationSpaces) {
                    return space;
                }
                return null;
            }
        }
        
        /// <summary>
        /// Gets or sets the StrokingParameters to use with active profile entity. </summary>
        public StrokingParameters ActiveStrokingParamaters {
            get{
                if(CurrentActive3dRule != null)
                    return new StrokingParametersProxy(CurrentActive3dRule);
                return null;
            }
            set{
                if(CurrentActive3dRule != null)
                    CurrentActive3dRule.SetStrokingParameters(value);
            }
        }

        /// <summary>
        /// Copies the plan geometry, the active profile geometry and the active 3d geometry
        /// of the given linear entity into this one. </summary>
        public void AssignGeometryFrom(LinearEntity2dInPlan linearEntity) {
            LinearElement geometry = linearEntity.BaseGeometry.Clone();
            AssignGeometryNoClone(geometry);
            if(ActiveProfileEntity != null && linearEntity.ActiveProfileEntity != null) {
                geometry = linearEntity.ActiveProfileEntity.ProfileGeometry.Clone();
                ActiveProfileEntity.AssignGeometryNoClone(geometry);
            }
            if(ActiveLinearEntity3d != null && linearEntity.ActiveLinearEntity3d != null) {
                geometry = linearEntity.ActiveLinearEntity3d.BaseGeometry.Clone();
                ActiveLinearEntity3d.AssignGeometryNoClone(geometry);
            }
        }

        /// <summary>
        /// Gets the SpeedTable referenced by the first SpeedTableRule of this entity. </summary>
        public SpeedTable SpeedTable {
            get {
                foreach(SpeedTableRule rule in base.GetRuleReferences<SpeedTableRule>()) {
                    return rule?.SpeedTable;
                }
                return null;
            }
        }
        
        /// <summary>
        /// Copies a source entity into a target space and, on Commit, turns every copy around to
        /// run the opposite way. Call Create, optionally inspect GetSourceCopyPairs, then call
        /// Commit once, which adjusts the copies before committing the underlying copy context.
        /// </summary>
        public class TransposeGeometryContext {
            GeometricEntity.CopyContext m_copyContext;
            IObjectTracker m_objectTracker;
            GeometricEntity m_sourceEntity;
            PlanSpace m_planSpace;

            /// <summary>
            /// m_planSpace is null when the target is not a PlanSpace, and Commit then leaves
            /// copied plan entities unreversed. VetoObjectCopy is handed to the copy context as its
            /// veto callback.
            /// </summary>
            TransposeGeometryContext(IObjectTracker objectTracker, GeometricEntity sourceEntity, GeometricSpace targetSpace) {
                this.m_objectTracker = objectTracker;
                this.m_sourceEntity = sourceEntity;
                this.m_planSpace = targetSpace as PlanSpace;
                this.m_copyContext = GeometricEntity.CopyContext.Create(this.m_objectTracker, sourceEntity.GeometricSpace,
                                        targetSpace, new List<GeometricEntity>() { sourceEntity }, true, VetoObjectCopy);
            }

            public static TransposeGeometryContext Create(IObjectTracker objectTracker, GeometricEntity sourceEntity, GeometricSpace targetSpace) {
                return new TransposeGeometryContext(objectTracker, sourceEntity, targetSpace);
            }

            public IEnumerable<KeyValuePair<GeometricEntity, GeometricEntity>> GetSourceCopyPairs() {
                return this.m_copyContext.GetSourceCopyPairs();
            }

            /// <summary>
            /// Looks up or creates the CivilModel for the tracker, then adjusts each copy according
            /// to its type before m_copyContext.Commit runs.
            /// </summary>
            public void Commit() {
                CivilModel civilModel = CivilModel.GetCivilModelAndCreateIfDontExist(this.m_objectTracker as IObjectSpace);
                foreach(KeyValuePair<GeometricEntity, GeometricEntity> copyPair in this.m_copyContext.GetSourceCopyPairs()) {

                    // The plan geometry is cloned, reversed through IReversible and reassigned.
                    // The element must implement IReversible, or the as-cast yields null and the
                    // Reverse call throws.
                    LinearEntity2dInPlan planEntity = copyPair.Value as LinearEntity2dInPlan;
                    if(planEntity!=null && this.m_planSpace != null) {
                        LinearElement elem = planEntity.BaseGeometry.Clone();
                        (elem as IReversible).Reverse();
                        planEntity.AssignGeometry(elem);

                        // reset rules based on new geometry
                        if(copyPair.Key is LinearEntity2dInPlan && ((LinearEntity2dInPlan)copyPair.Key).DrivingRule != null) {
                            ComplexRuleEntry.DirectionEnum[] index = null;
                            AddCivilRulesToExistingGeometryHelper.Create(true,true).BuildRuleFromGeometry(this.m_objectTracker, civilModel,
                                      this.m_planSpace.GetLinearEntity2dInPlanFactory(), planEntity,
                                    /* searcher */ false,out index);
                        }
                    }
                    // The profile is reversed over the length of its horizontal reference. Rules
                    // are rebuilt only when the source profile is constrained and is not driven by
                    // BaseProfileByProjectingFeaturizedEntityRule; the source must be in a
                    // LongSectionSpace.
                    ProfileEntity profileEntity = copyPair.Value as ProfileEntity;
                    if(profileEntity != null) {
                        ProfileElement elem = profileEntity.BaseProfileGeometry;
                        if(elem != null) {
                            elem = elem.GetInReverseDirection(profileEntity.HorizontalReference.Geometry.Length);
                            profileEntity.AssignGeometry(elem);

                            ProfileEntity sourceOriginal = copyPair.Key as ProfileEntity;
                            if(sourceOriginal.IsConstrained && !(sourceOriginal.GeometricRule is BaseProfileByProjectingFeaturizedEntityRule)) {
                                ComplexRuleEntry.DirectionEnum[] index = null;
                                AddCivilRulesToExistingGeometryHelper.Create(true, true).BuildRuleFromGeometry( this.m_objectTracker, 
                                    civilModel,
                                    (sourceOriginal.GeometricSpace as LongSectionSpace).GetProfileEntityFactory(), 
                                    profileEntity,
                                    /* searcher */ false, out index);
                            }
                        }
                    }

                    // Mirrors the station coordinate along the long section: X' = L − X. For
                    // example, with L = 100, a point at X = 30 moves to X = 70, and Y and Z keep
                    // their values.
                    ProfilePointEntity pointEntity = copyPair.Value as ProfilePointEntity;
                    if(pointEntity != null) {
                        DPoint3d p = pointEntity.Coordinates;
                        p.X = (pointEntity.GeometricSpace as LongSectionSpace).LinearDefinition.Geometry.Length - p.X;
                        pointEntity.Coordinates = p;
                    }
                }
                // Runs only after every copy has been adjusted in the loop above.
                this.m_copyContext.Commit();
            }

            /// <summary>
            /// Returns true only for StationingEntity children and false for everything else.
            /// </summary>
            bool VetoObjectCopy(object child) {
                Entity childEntity = child as Entity;
                if(childEntity!=null) {
                    if(childEntity is StationingEntity)
                        return true;
                }
                return false;
            }
        }
        
        /// <summary>
        /// Override of GetRootEntites adding the ActiveLinearEntity3d and the global rule 
        /// when the linear entity has been generated from a linear entity3d
        /// </summary>
        protected override void AddRootEntitiesInternal(Entity.AddRelatedEntityDelegate addEntity) {
            base.AddRootEntitiesInternal(addEntity);
            if(this.IsGeneratedFrom3d) {
                addEntity(ActiveLinearEntity3d, CurrentActive3dRule as Active3dByExisting3dRule);
            }
        }

        /// <summary>
        /// Refuses an item type that is already attached to a profile of the long section
        /// or to the active linear entity 3d.
        /// </summary>
        protected override bool AllowItemType(IECInstance itemType) {
            if(this.LongSectionSpace != null) {
                foreach(ProfileEntity profile in this.LongSectionSpace.GetGeometricEntities<ProfileEntity>()) {
                    if(profile.ContainsItemTypeOfType(((IECNamedValueContainer)itemType).ClassDefinition))
                        return false;
                }
            }
            if(ActiveLinearEntity3d != null && ActiveLinearEntity3d.ContainsItemTypeOfType(((IECNamedValueContainer)itemType).ClassDefinition))
                return false;
            return true;
        }

        /// <summary>
        /// Casts each stored item, so a non-DTMEntityByElementsRule entry throws
        /// InvalidCastException during enumeration.
        /// </summary>
        public IEnumerable<DTMEntityByElementsRule> GetDTMRules() {
            foreach(DTMEntityByElementsRule rule in this.m_dtmPropertiesLink)
                yield return rule;
        }

        /// <summary>
        /// Keeps no values of its own: every property reads and writes the wrapped rule, so changes
        /// made through the proxy reach the rule immediately.
        /// </summary>
        private class StrokingParametersProxy : StrokingParameters {
            Active3dRule m_rule;
            public StrokingParametersProxy(Active3dRule rule) {
                m_rule = rule;
            }
            public override double CurveStroking {
                get { return m_rule.CurveStroking; }
                set { m_rule.CurveStroking = value; }
            }
            public override double HorizontalFilterTolerance {
                get { return m_rule.HorizontalFilterTolerance; }
                set { m_rule.HorizontalFilterTolerance = value; }
            }
            public override double LinearStroking {
                get { return m_rule.LinearStroking; }
                set { m_rule.LinearStroking = value; }
            }

            public override double ProfileStroking {
                get { return m_rule.ProfileStroking; }
                set { m_rule.ProfileStroking = value; }
            }
            public override StrokingByStepMethod StrokingByStepMethodOption {
                get { return m_rule.StrokingByStepMethodOption.Value; }
                set { m_rule.StrokingByStepMethodOption.Value = value; }
            }
            public override StrokingMethod StrokingMethodOption {
                get { return m_rule.StrokingMethodOption.Value; }
                set { m_rule.StrokingMethodOption.Value = value; }
            }
            public override double VerticalFilterTolerance {
                get { return m_rule.VerticalFilterTolerance; }
                set { m_rule.VerticalFilterTolerance = value; }
            }
        }

        /// <summary>
        /// Relationship holder whose Tag is stored as the integer property "Tag" on its
        /// ModelRelationshipInfoInstance. ReferencedObject is only an in-memory field that the
        /// accessor refreshes on each read.
        /// </summary>
        internal class TaggedLinear3dReference : IModelRelationshipInfoHolder {
            ModelRelationshipInfoInstance m_info;
            LinearEntity3d m_referencedObject;
            private const string PROP_Tag = "Tag";

            /// <summary>
            /// A missing property reads as 0, so an unset Tag reads as (ProfileType)0.
            /// </summary>
            protected int GetIntegerProperty(string accessString) {
                object value = m_info.GetProperty(accessString);
                if(value == null)
                    return 0;
                return (int)value;
            }

            protected void SetIntegerProperty(string accessString, int val) {
                m_info.AddProperty(accessString, val);
            }

            /// <summary>
            /// Registers this class with a factory lambda, together with its integer Tag property,
            /// in the given schema.
            /// </summary>
            internal static void Register(IECSchema schema) {
                ModelRelationshipInfoInstance.AddClass<TaggedLinear3dReference>(schema, () => new TaggedLinear3dReference())
                    .AddProperty(PROP_Tag, Bentley.ECObjects.ECObjects.IntegerType);
            }

            void IModelRelationshipInfoHolder.SetModelRelationshipInfo(ModelRelationshipInfoInstance info) {
                m_info = info;
            }

            ModelRelationshipInfoInstance IModelRelationshipInfoHolder.Info {
                get { return m_info; }
            }

            /// <summary>
            /// Each new holder creates its own info instance bound to itself.
            /// </summary>
            public TaggedLinear3dReference() {
                m_info = new ModelRelationshipInfoInstance(this);
            }

            public ProfileType Tag {
                get { return (ProfileType)GetIntegerProperty(PROP_Tag); }
                set { SetIntegerProperty(PROP_Tag, (int)value); }
            }

            public LinearEntity3d ReferencedObject {
                get { return m_referencedObject; }
                set { m_referencedObject = value; }
            }
        }

        /// <summary>
        /// Typed view over the QualifiedReferenceList produced by the delegate. Each entry pairs a
        /// LinearEntity3d with a TaggedLinear3dReference holder.
        /// </summary>
        internal class TaggedLinear3dReferenceAccessor : IEnumerable<TaggedLinear3dReference> {
            QualifiedReferenceList m_list;
            LinearEntity2dInPlan m_parent;

            protected TaggedLinear3dReferenceAccessor(LinearEntity2dInPlan parent, QualifiedReferenceList.GetInnerListDelegate del) {
                m_parent = parent;
                m_list = new QualifiedReferenceList(del);
            }

            /// <summary>
            /// Writes the entry's referenced object into the holder on each read, so the holder's
            /// in-memory field matches the list entry.
            /// </summary>
            TaggedLinear3dReference GetPersisted(QualifiedReference reference) {
                TaggedLinear3dReference result = reference.Holder as TaggedLinear3dReference;
                result.ReferencedObject = reference.ReferencedObject as LinearEntity3d;
                return result;
            }

            void Insert(int index, TaggedLinear3dReference interest) {
                QualifiedReference reference = new QualifiedReference(interest.ReferencedObject, interest);
                m_list.Insert(index, reference);
            }

            void Add(TaggedLinear3dReference interest) {
                QualifiedReference reference = new QualifiedReference(interest.ReferencedObject, interest);
                m_list.Add(reference);
            }

            internal void RemoveAt(int i) {
                m_list.RemoveAt(i);
            }

            internal void Clear() {
                m_list.Clear();
            }

            TaggedLinear3dReference AddNew(ProfileType tag, LinearEntity3d referencedEntity) {
                TaggedLinear3dReference reference = new TaggedLinear3dReference();
                reference.Tag = tag;
                reference.ReferencedObject = referencedEntity;
                Add(reference);
                return reference;
            }

            public int Count {
                get { return m_list.Count; }
            }

            /// <summary>
            /// Builds a fresh QualifiedReference to search with, so whether a match is found
            /// depends on how QualifiedReference compares entries.
            /// </summary>
            public int IndexOf(TaggedLinear3dReference o) {
                QualifiedReference reference = new QualifiedReference(o.ReferencedObject, o);
                return m_list.IndexOf(reference);
            }

            public TaggedLinear3dReference this[int i] {
                get { return GetPersisted(m_list.GetAt(i)); }
            }

            IEnumerable<TaggedLinear3dReference> Members {
                get {
                    foreach(QualifiedReference reference in m_list.GetMembers())
                        yield return GetPersisted(reference);
                }
            }

            /// <summary>
            /// Linear scan in list order; returns the first match or null.
            /// </summary>
            public LinearEntity3d GetFromTag(ProfileType tag) {
                foreach(TaggedLinear3dReference reference in this) {
                    if(reference.Tag == tag)
                        return reference.ReferencedObject;
                }
                return null;
            }

            /// <summary>
            /// Scans backwards and removes one entry at most: the last one carrying the tag.
            /// </summary>
            public bool RemoveFromTag(ProfileType tag) {
                for(int i = Count - 1; i >= 0; i--) {
                    if(this[i].Tag == tag) {
                        RemoveAt(i);
                        return true;
                    }
                }
                return false;
            }

            public bool ExistTag(ProfileType tag) {
                return GetFromTag(tag) != null;
            }

            /// <summary>
            /// Does not check for an existing entry with the same tag.
            /// </summary>
            public void Add(LinearEntity3d ga, ProfileType tag) {
                AddNew(tag, ga);
            }

            public IEnumerator<TaggedLinear3dReference> GetEnumerator() {
                return Members.GetEnumerator();
            }

            IEnumerator IEnumerable.GetEnumerator() {
                return Members.GetEnumerator();
            }

            public static TaggedLinear3dReferenceAccessor Create(LinearEntity2dInPlan parent, QualifiedReferenceList.GetInnerListDelegate del) {
                return new TaggedLinear3dReferenceAccessor(parent, del);
            }
        }

        /// <summary>
        /// With intervals, it sets the parent's 3D entity to Construction, clears each interval
        /// recursively and marks that interval's 3D entity for deletion. It then empties the active
        /// rule's profile holder; the rule and this entity's own 3D entity are kept.
        /// </summary>
        public void ClearActiveProfileEntity(IObjectTracker objectTracker) {
            if(this.IntervalDefinition != null) {
                this.SetLinearEntity3dToConstruction();
                foreach(LinearEntity2dInPlan item in this.Intervals) {
                    item.ClearActiveProfileEntity(objectTracker);
                    objectTracker.MarkForDeletion(item.ActiveLinearEntity3d);
                }
            }

            Active3dRule Rule = CurrentActive3dRule;
            if(Rule!=null)
                Rule.ActiveProfileEntityHolder.ObjectReference = null;
        }

        /// <summary>
        /// Passes no stroking parameters and goes through SetActiveProfileEntity, so the 3D entity
        /// is built from the template.
        /// </summary>
        public void SetActiveProfileEntityByTemplate(ProfileEntity profile,LinearEntity3d template) {
            SetActiveProfileEntity(profile, /* stroking parameters */ null, template);
        }

        public void SetActiveProfileEntityByFactory(ProfileEntity profile, ILinearEntity3dFactory factory) {
            SetActiveProfileEntityByFactory(profile, factory, true);
        }

        /// <summary>With overrideProfile false, an active profile the entity already has is kept and nothing is set.</summary>
        public void SetActiveProfileEntityByFactory(ProfileEntity profile, ILinearEntity3dFactory factory, bool evaluateLinearentity3d = true, bool overrideProfile = true) {
            // When not overriding and a profile is already active, returns before touching the
            // rule or any 3D entity.
            if(!overrideProfile && ActiveProfileEntity != null)
                return;
            SetActiveProfileEntity(profile, /* stroking parameters */ null, factory, evaluateLinearentity3d);
        }
        
        TaggedLinear3dByPlanProfileRule GetTagged3dRule(ProfileType tag) {
            foreach(TaggedLinear3dByPlanProfileRule rule in m_taggedLinearEntity3dRules) {
                if(rule.Tag == tag)
                    return rule;
            }
            return null;
        }

        void AddTagged3dRule(TaggedLinear3dByPlanProfileRule rule) {
            m_taggedLinearEntity3dRules.Add(rule);
        }
        
        /// <summary>
        /// Reuses the rule for the tag only when a tagged entity already exists. Otherwise it
        /// appends a new rule even if one with that tag is listed, and GetTagged3dRule keeps
        /// returning the first. A template is preferred over the factory; with neither, the rule is
        /// set up but no 3D entity is constructed.
        /// </summary>
        void SetTaggedLinear3dRule(ProfileType tag, ProfileEntity profile, StrokingParameters strokeParamaters, ILinearEntity3dFactory factory, LinearEntity3d template, bool evaluateLinearentity3d) {
            LinearEntity3d taggedEntity = GetTaggedLinearEntity3d(tag);
            TaggedLinear3dByPlanProfileRule rule = null;
            if(taggedEntity != null)
                rule = GetTagged3dRule(tag);
            if(rule != null) {
                rule.SetActiveProfile(profile);
            } else {
                rule = new TaggedLinear3dByPlanProfileRule(tag,profile);
                AddTagged3dRule(rule);
            }
            if(strokeParamaters != null) {
                rule.SetStrokingParameters(strokeParamaters);
            }
            if(template != null) {
                rule.ConstructLinearEntity3d(template);
            } else {
                if(factory != null) {
                    rule.ConstructLinearEntity3d(factory,evaluateLinearentity3d);
                }
            }
        }
        /// <summary>
        /// An existing active rule just receives the new profile. Otherwise, an entity driven by
        /// LinElemByLinEnt3dRule gets an Active3dByExisting3dRule, with the template defaulting to
        /// that rule's LinearElementReference, and any other entity gets an
        /// Active3dByPlanProfileRule. The rule is stored in the holder before stroking and
        /// construction, so CurrentActive3dRule already returns it while those run.
        /// </summary>
        void SetActive3dRule(ProfileEntity profile, StrokingParameters strokeParamaters,ILinearEntity3dFactory factory,LinearEntity3d template, bool evaluateLinearentity3d ) {
            LinElemByLinEnt3dRule linearEntity3dRule = this.GeometricRule as LinElemByLinEnt3dRule;
            Active3dRule rule = CurrentActive3dRule;

            // we have an active rule
            if(rule != null) {
                // we set the profile entity for this active rule
                rule.SetActiveProfile(profile);
            }
            else {
                if(linearEntity3dRule == null) {
                    rule = new Active3dByPlanProfileRule(profile);
                } else {
                    rule = new Active3dByExisting3dRule(profile);
                    if(template == null)
                        template = linearEntity3dRule.LinearElementReference;
                }
            }
            Active3dRuleHolder.ObjectReference = rule;
            if(strokeParamaters != null) {
                rule.SetStrokingParameters(strokeParamaters);
            }
            if(template != null) {
                rule.ConstructLinearEntity3d(template);
            } else {
                if(factory != null) {
                    rule.ConstructLinearEntity3d(factory,evaluateLinearentity3d);
                }
            }

        }

        /// <summary>
        /// Always evaluates: calls SetActive3dRule with no factory and evaluateLinearentity3d true.
        /// </summary>
        public void SetActiveProfileEntity(ProfileEntity profile, StrokingParameters strokeParamaters, LinearEntity3d template) {
            SetActive3dRule(profile, strokeParamaters, null,template,true);
        }

        /// <summary>
        /// Returns false and changes nothing when the plan rule owns its target and force is false.
        /// Otherwise it marks and persists the deletion of the plan rule and, under an
        /// Active3dByExisting3dRule, of the profile's ProfileByLinearEntity3dRule, and then empties
        /// that active rule holder. It returns true even when neither rule was present.
        /// </summary>
        public bool ClearLinElemByLinEnt3dRuleRule(IObjectTracker objectTracker,bool force) {
            LinElemByLinEnt3dRule rule=this.GeometricRule as LinElemByLinEnt3dRule;
            if(rule!=null && rule.OwnsTarget && !force)
                return false;

            if(rule!=null) {
                objectTracker.MarkForDeletion(rule);
                objectTracker.PersistChanges(rule);
            }

            if(this.ActiveProfileEntity!=null && this.Active3dRuleHolder.ObjectReference is Active3dByExisting3dRule) {
                var rule2=this.ActiveProfileEntity.GeometricRule as ProfileByLinearEntity3dRule;
                if(rule2!=null) {
                    objectTracker.MarkForDeletion(rule2);
                    objectTracker.PersistChanges(rule2);
                }
            }

            if(this.Active3dRuleHolder.ObjectReference is Active3dByExisting3dRule) {
                this.Active3dRuleHolder.ObjectReference=null;
                objectTracker.PersistChanges(this);
            }
            return true;
        }

        /// <summary>
        /// Uses the factory with evaluation on; the four-argument overload lets the caller choose.
        /// </summary>
        public void SetActiveProfileEntity(ProfileEntity profile, StrokingParameters strokeParamaters, ILinearEntity3dFactory factory) {
            SetActive3dRule(profile, strokeParamaters, factory,null,true);
        }

        public void SetActiveProfileEntity(ProfileEntity profile, StrokingParameters strokeParamaters, ILinearEntity3dFactory factory, bool evaluate3d) {
            SetActive3dRule(profile, strokeParamaters, factory,null,evaluate3d);

        }
        /// <summary>
        /// Routes to SetTaggedLinear3dRule without a template, so the factory is the only way a
        /// missing tagged entity can be built.
        /// </summary>
        public void SetTaggedLinear3dEntityByProfile(ProfileType tag, ProfileEntity profile, StrokingParameters strokeParamaters, ILinearEntity3dFactory factory,bool evaluate3d) {
            SetTaggedLinear3dRule(tag,profile, strokeParamaters, factory,null,evaluate3d);
        }

        /// <summary>
        /// Returns null and leaves the existing stationing untouched when one is already set.
        /// </summary>
        public StationingEntity AddStationing(DistanceAlongEntry startDistance,StationEntry startStation, StationingEntity.StationingMethodEnum stationingMethod) {
            if(StationingEntityHolder.ObjectReference == null) {
                StationingEntity entity = new StationingEntity(startDistance,startStation, this, stationingMethod);
                StationingEntityHolder.ObjectReference = entity;
                return entity;
            }            
            return null;

        }
        
        /// <summary>
        /// Overwrites any existing stationing; the previous StationingEntity is not marked for
        /// deletion here.
        /// </summary>
        public StationingEntity ReplaceStationing(DistanceAlongEntry startDistance,StationEntry startStation, StationingEntity.StationingMethodEnum stationingMethod) {           
                StationingEntity entity = new StationingEntity(startDistance,startStation, this, stationingMethod);
                StationingEntityHolder.ObjectReference = entity;
                return entity;
        }

        
        /// <summary>
        /// Warning: default parameters for stationing property should match StationingEntity.GetPropertyDefaultValue
        /// not the StationingEntityRule ones
        /// </summary>
        public StationingEntity AddStationing(StationingEntity.StationingMethodEnum stationingMethod) {
            // Creates stationing at distance 0.0 and station 0.0 only when none exists; otherwise
            // returns null.
            if(StationingEntityHolder.ObjectReference == null) {
                StationingEntity entity = new StationingEntity(new DistanceAlongEntry(0.0,true),new StationEntry(0.0, this,true), this, stationingMethod);
                StationingEntityHolder.ObjectReference = entity;
                return entity;
            }            
            return null;
        }

        /// <summary>
        /// Null when the holder is empty or holds something other than an Active3dRule.
        /// </summary>
        internal Active3dRule CurrentActive3dRule{
            get{
                return this.Active3dRuleHolder.ObjectReference as Active3dRule;
            }
        }
        // this function return the profile geometry spanned by an interval of this
        // entity, if you give a shiftero which is true , the geometry will
        // be shifted so that its interval first point will be at zero
        public ProfileElement GetProfileForIntervalExtent(LinearEntity2dInPlan interval, ProfileEntity entity, bool shiftToZero) {
            // Returns null when the interval has a base that does not list it. Vertical lines
            // spanning Y ±1,000,000 at the interval's start and end distances are intersected with
            // the profile, and the first hit gives each parameter. With no hit, the profile's own
            // start or end parameter is used. For example, an interval from 200 to 350, shifted,
            // yields a profile covering X 0 to 150.
            double startDist, endDist;

            if(interval.BaseLinearEntity2d != null) {
                if(interval.BaseLinearEntity2d.GetIndexOfInterval(interval)== -1)
                    return null;
            }

            startDist = GetIntervalStartDistance(interval);
            endDist = GetIntervalEndDistance(interval);
            //Vertical line to query the profile
            DPoint3d startTop = new DPoint3d(startDist,1000000,0);
            DPoint3d startBottom = new DPoint3d(startDist,-1000000,0);
            Line startLine = new Line(startTop,startBottom);
            LinearIntersectionCollection intersections = entity.ProfileGeometry.Intersect(startLine);
            double startParam = startDist, endParam=endDist;
            if(intersections.Count>=1)
                startParam = intersections.Item(0).PointOn1.Parameter;
            else
                startParam = entity.ProfileGeometry.StartPoint.Parameter;

            DPoint3d endTop = new DPoint3d(endDist,1000000,0);
            DPoint3d endBottom = new DPoint3d(endDist,-1000000,0);
            Line endLine = new Line(endTop,endBottom);
            intersections = entity.ProfileGeometry.Intersect(endLine);
            if(intersections.Count>=1)
                endParam = intersections.Item(0).PointOn1.Parameter;
            else
                endParam = entity.ProfileGeometry.EndPoint.Parameter;

            ProfileElement profile = entity.ProfileGeometry.GetPartialByParameters(startParam,endParam) as ProfileElement;
            if(shiftToZero)
                return profile.GetShiftedProfileAlongX(-startDist);
            else
                return profile;
        }

        ///<summary>
        /// Gets the key station list name set
        ///<summary>
        public KeyStationListNameSet KeyStationListNameSet {
            get{
                return (KeyStationListNameSet)m_keyStationListNameSetHolder.ObjectReference;
            }
        }

        ///<summary>
        /// AddKeyStationList has two purpose
        /// - Create the KeyStationListNameSet if not instantiated
        /// - Call the method Add of KeyStationListNameSet to add a KeyStationList
        ///<summary>
        public KeyStationListEntity AddKeyStationList(IObjectTracker objectTracker, string name) {
            //Create KeyStationListNameSet if not instanciated
            if(this.KeyStationListNameSet == null)
                m_keyStationListNameSetHolder.ObjectReference = KeyStationListNameSet.Create();

            //Get unique name for keystationList in the set
            string newName = this.KeyStationListNameSet.GetUniqueName(name);
            // Runs after the set exists and the requested name has been made unique, so Add gets a
            // name not yet in the set. Both the set and the new entity are then persisted through
            // the tracker.
            KeyStationListEntity newKSEntity = KeyStationListNameSet.Add(newName);
            objectTracker.PersistChanges(KeyStationListNameSet);
            objectTracker.PersistChanges(newKSEntity);
            return newKSEntity;
        }
        ///<summary>
        /// RemoveKeyStatinList call the method Remove of KeyStationList nameSet
        ///<summary>
        public void RemoveKeyStationList(IObjectTracker objectTracker, string name){
            // Does nothing, and persists nothing, when no key station list set exists yet.
            if(this.KeyStationListNameSet != null) {
                this.KeyStationListNameSet.Remove(name);
                objectTracker.PersistChanges(KeyStationListNameSet);
            }
        }
        ///<summary>
        /// RenameKeyStationList call the method RenameKeyStationList of the keyStationListNameSet
        /// to rename oldName withe name.
        /// Return the unique name for the new name
        ///<summary>
        public string RenameKeyStationList(IObjectTracker objectTracker, string oldName, string name) {
            // A clashing new name is replaced by a unique one before Rename. The returned string
            // is the name actually applied, or the unchanged input when no set exists and nothing
            // was renamed.
            if(this.KeyStationListNameSet != null) {
                //Name is not unique, get an unique name
                if(this.KeyStationListNameSet.ExistName(name))
                    name = this.KeyStationListNameSet.GetUniqueName(name);
                KeyStationListNameSet.Rename(oldName, name);
                objectTracker.PersistChanges(KeyStationListNameSet);
            }
            return name;
        }
    }
}
