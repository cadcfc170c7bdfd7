/*
 * Registers lightweight EC class descriptions for angle and direction parameters and for their
 * rules, and gathers relationship-name strings used across the model code. Each binder keeps one
 * static ModelLightweightClass that it builds the first time its Class property is read. The build
 * passes a class name and a base class taken from another binder's Class, plus a factory delegate
 * for concrete types. The two parameter binders also add one double property each. Its getter and
 * setter delegates switch on a PropertyIndex value and read or write the matching field on the
 * instance object. Reading a derived binder's Class first reads its base binder's Class, so base
 * classes are built before the classes that extend them.
 */
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.GeometryModel;
using Bentley.ECObjects.XML;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    #region class ECAngleParameterBinder
    /// <summary>
    /// Describes AngleParameter objects to the EC layer. It creates a concrete class derived from
    /// the parameter base class and adds one double property that maps straight onto
    /// AngleParameter.Angle.
    /// </summary>
    class ECAngleParameterBinder
    {
        #region private constants
        /// <summary>
        /// Name under which the lightweight class is created; it is the first argument to
        /// ModelLightweightClass.Create below.
        /// </summary>
        private const string CLASS_AngleParameter = "AngleParameter";
        #endregion

        #region ECProperty and PropertyIndex

        #region PropertyIndex
        /// <summary>
        /// Identifies which property a getter or setter call is for. The enum value is handed to
        /// LightweightProperty as its property data, and the callbacks expect that object as
        /// propertyData and cast it back to this type to choose a case.
        /// </summary>
        enum PropertyIndex
        {
            /// <summary>
            /// First member, so its underlying value is 0. Members added later get 1, 2 and so on,
            /// and each new one needs its own case in both callbacks or it falls through to the
            /// defaults.
            /// </summary>
            Angle,
        }
        #endregion

        /// <summary>
        /// Property name as registered on the class; it is paired with PropertyIndex.Angle in the
        /// LightweightProperty constructor.
        /// </summary>
        private const string PROP_AngleParameter_Angle = "Angle";
        #endregion

        #region private members
        /// <summary>
        /// Cached class description: null until Class is first read, then returned on every later
        /// read.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        #endregion

        #region public properties
        /// <summary>
        /// Returns the cached class, building it on first access. The build has two steps that must
        /// stay in this order: create the class, then add the Angle property to the created object.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                // Only a read that finds no cached class takes this branch. Later reads skip it,
                // so they do not add the Angle property a second time.
                if (m_class == null)
                {
                    // Reading ECParameterBinder.Class as an argument builds the base class, if
                    // needed, before this one is created from it. The anonymous delegate returns a
                    // new AngleParameter from AngleParameter.Create. It is passed in here, not
                    // called.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<AngleParameter>(CLASS_AngleParameter, RalmeNo.Model.EC.ECParameterBinder.Class, delegate
                    {
                        return AngleParameter.Create();
                    });
                    
                    // Angle 
                    Bentley.ECObjects.Lightweight.LightweightDoubleType.ValueDelegate getter = GetDoubleDelegate;
                    // The getter and setter are method-group conversions of the static
                    // GetDoubleDelegate and SetDoubleDelegate below. Those two methods then serve
                    // every read and write of Angle.
                    Bentley.ECObjects.Lightweight.LightweightDoubleType.SetDelegate setter = SetDoubleDelegate;
                    // The double type bundles both callbacks, so Angle values are read from and
                    // written to the AngleParameter object through them.
                    Bentley.ECObjects.Lightweight.LightweightDoubleType ecType = new Bentley.ECObjects.Lightweight.LightweightDoubleType(getter, setter);
                    // The third argument, PropertyIndex.Angle, is boxed to object. It is what the
                    // callbacks expect as propertyData, and it is how they tell which property is
                    // being accessed.
                    Bentley.ECObjects.Lightweight.LightweightProperty ecProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_AngleParameter_Angle, ecType, PropertyIndex.Angle);
                    // At this point m_class is already assigned; until this Add runs, the cached
                    // class has no Angle property.
                    m_class.Add(ecProperty);
                                            
                }
                return m_class;
            }
        }

        /// <summary>
        /// Read callback for this class's double properties. instanceData must be an
        /// AngleParameter: the as-cast gives null for any other object, and reading Angle from null
        /// throws. Example: an AngleParameter whose Angle is 1.5, with propertyData
        /// PropertyIndex.Angle, takes the Angle case and returns 1.5.
        /// </summary>
        public static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Unboxing cast: propertyData must be a boxed PropertyIndex. A null makes this throw
            // NullReferenceException, and a boxed object of an unrelated type makes it throw
            // InvalidCastException.
            switch ((PropertyIndex)propertyData)
            {
                // The value is returned as stored, with no conversion, so the EC value and
                // AngleParameter.Angle are always equal on read.
                case PropertyIndex.Angle:
                    {
                        double angle = (instanceData as AngleParameter).Angle;
                        
                        return angle;
                        
                    }
            }
            // Reached only for an index value with no case, such as an int outside the defined
            // members cast to PropertyIndex; such reads give 0.0 instead of an error.
            return 0.0;
        }

        /// <summary>
        /// Write callback and counterpart of GetDoubleDelegate, with the same casts: propertyData
        /// must be a boxed PropertyIndex and instanceData an AngleParameter. Example: value 0.25
        /// with PropertyIndex.Angle sets the instance's Angle to 0.25.
        /// </summary>
        public static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            // An index value without a case falls out of the switch, so that write leaves the
            // instance unchanged and reports nothing.
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Angle:
                    {
                        (instanceData as AngleParameter).Angle = value;
                    }
                    break;
            }
        }
        #endregion
    }
    #endregion

    #region class ECAngleParameterRuleBinder

    /// <summary>
    /// Registers AngleParameterRule through CreateAbstract. No factory delegate is passed, and no
    /// properties are added here, so the class only names the type and links it to its base.
    /// </summary>
    public class ECAngleParameterRuleBinder
    {
        #region private constants
        /// <summary>
        /// Class name passed to CreateAbstract below.
        /// </summary>
        private const string CLASS_AngleParameterRule = "AngleParameterRule";
        #endregion
        
        #region private members
        /// <summary>
        /// Built on the first read of Class and reused afterwards.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        #endregion

        #region public properties
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // The base class comes through the generic
                    // ECClassBinder<ECEnhancedRuleBinder>.Class. Reading it as an argument builds
                    // that base first if it does not exist yet.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<AngleParameterRule>(CLASS_AngleParameterRule, RalmeNo.Objects.ECClassBinder<RalmeNo.Model.EC.ECEnhancedRuleBinder>.Class);

                }
                return m_class;
            }
        }
        #endregion
    }
    #endregion

    #region class ECDirectionParameterBinder
    /// <summary>
    /// Same two-step pattern as the angle binder, for DirectionParameter and its Direction value.
    /// Here the two callbacks are private, so outside code reaches them only through the delegates
    /// registered on the class.
    /// </summary>
    class ECDirectionParameterBinder
    {
        #region private constants
        /// <summary>
        /// Name under which the DirectionParameter lightweight class is created.
        /// </summary>
        private const string CLASS_DirectionParameter = "DirectionParameter";
        #endregion

        #region ECProperty and PropertyIndex

        #region PropertyIndex
        /// <summary>
        /// This binder's own index enum. It is separate from the angle binder's enum, and the
        /// callbacks below cast propertyData to this type.
        /// </summary>
        enum PropertyIndex
        {
            Direction,
        }
        #endregion

        /// <summary>
        /// Property name paired with PropertyIndex.Direction when the property is registered.
        /// </summary>
        private const string PROP_DirectionParameter_Direction = "Direction";
        #endregion

        #region private members
        /// <summary>
        /// Cached class description, null until Class is first read.
        /// </summary>
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        #endregion

        #region public properties
        /// <summary>
        /// Builds the class on first access. It is created from the parameter base class with a
        /// DirectionParameter factory, then the Direction double property is added.
        /// </summary>
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Shares its base with the angle binder, so both parameter classes are created
                    // from ECParameterBinder.Class. The delegate returns
                    // DirectionParameter.Create() and is not called here.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<DirectionParameter>(CLASS_DirectionParameter, RalmeNo.Model.EC.ECParameterBinder.Class, delegate
                    {
                        return DirectionParameter.Create();
                    });

                    // Direction 
                    Bentley.ECObjects.Lightweight.LightweightDoubleType.ValueDelegate getter = GetDoubleDelegate;
                    Bentley.ECObjects.Lightweight.LightweightDoubleType.SetDelegate setter = SetDoubleDelegate;
                    // The getter and setter point at the private static methods below, which
                    // handle every Direction read and write.
                    Bentley.ECObjects.Lightweight.LightweightDoubleType ecType = new Bentley.ECObjects.Lightweight.LightweightDoubleType(getter, setter);
                    // PropertyIndex.Direction here is this class's nested enum value, which is
                    // what the callbacks below expect to unbox from propertyData.
                    Bentley.ECObjects.Lightweight.LightweightProperty ecProperty = new Bentley.ECObjects.Lightweight.LightweightProperty(PROP_DirectionParameter_Direction, ecType, PropertyIndex.Direction);
                    // Runs after m_class is assigned, so the property is attached to the cached
                    // object that every later reader gets.
                    m_class.Add(ecProperty);

                }
                return m_class;
            }
        }

        /// <summary>
        /// Returns the Direction field of a DirectionParameter. As with the angle getter, an
        /// instanceData of another type makes the as-cast yield null and the read throw. Example:
        /// Direction 90.0 with propertyData PropertyIndex.Direction returns 90.0.
        /// </summary>
        private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Direction:
                    {
                        double direction = (instanceData as DirectionParameter).Direction;

                        return direction;

                    }
            }
            // Fallback for an index value without a case: returns 0.0 rather than throwing.
            return 0.0;
        }

        /// <summary>
        /// Stores value into DirectionParameter.Direction when propertyData is
        /// PropertyIndex.Direction. Any other index value falls out of the switch and leaves the
        /// instance unchanged.
        /// </summary>
        private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.Direction:
                    {
                        (instanceData as DirectionParameter).Direction = value;
                    }
                    break;
            }
        }
        #endregion
    }
    #endregion

    #region class ECDirectionParameterRuleBinder
    /// <summary>
    /// Registers DirectionParameterRule through CreateAbstract, with no factory and no added
    /// properties. ECDirectionParameterToPointEntity2dRuleBinder uses this class as its base.
    /// </summary>
    public class ECDirectionParameterRuleBinder
    {
        #region private constants
        private const string CLASS_DirectionParameterRule = "DirectionParameterRule";
        #endregion

        #region private members
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        #endregion

        #region public properties
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Reading ECGeometricEntityReferencingRuleBinder.Class as an argument builds
                    // that base class first if it is not cached yet.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.CreateAbstract<DirectionParameterRule>(CLASS_DirectionParameterRule, ECGeometricEntityReferencingRuleBinder.Class);
                }
                return m_class;
            }
        }
        #endregion
    }
    #endregion

    #region class ECDirectionParameterToPointEntity2dRuleBinder
    /// <summary>
    /// Concrete rule class built on DirectionParameterRule. On the first access to Class, the chain
    /// is built base first: the geometric-entity-referencing rule class, then
    /// DirectionParameterRule, then this class.
    /// </summary>
    public class ECDirectionParameterToPointEntity2dRuleBinder
    {
        #region private constants
        private const string CLASS_DirectionParameterToPointEntity2dRule = "DirectionParameterToPointEntity2dRule";
        #endregion

        #region private members
        private static Bentley.RalmeNo.Objects.ModelLightweightClass m_class;
        #endregion

        #region public properties
        public static Bentley.RalmeNo.Objects.ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // ECDirectionParameterRuleBinder.Class is evaluated before Create runs, so the
                    // parent exists when this class is created. The factory delegate returns a new
                    // instance from DirectionParameterToPointEntity2dRule.Create and is not called
                    // here.
                    m_class = Bentley.RalmeNo.Objects.ModelLightweightClass.Create<DirectionParameterToPointEntity2dRule>(CLASS_DirectionParameterToPointEntity2dRule, ECDirectionParameterRuleBinder.Class,
                                                                                                                delegate
                                                                                                                {
                                                                                                                    return DirectionParameterToPointEntity2dRule.Create();
                                                                                                                });
                }
                // No properties are added to this class here; later reads return the cached object
                // unchanged.
                return m_class;
            }
        }
        #endregion
    }
    #endregion

    #region class Constants

    /// <summary>
    /// Holds string names shared across the model code: one class name, relationship names under
    /// the REL_ prefix and a resource root name. All members are C# const, so their values are
    /// copied into each compiled caller, and changing a value means rebuilding the code that uses
    /// it.
    /// </summary>
    public class Constants
    {
        #region GeometricModel
        /// <summary>
        /// Class name string, kept apart from the REL_ relationship names that follow.
        /// </summary>
        public const string CLASS_GeometricModel = "GeometricModel";
        #endregion

        #region GeometricModel Relationships
        /// <summary>
        /// Most values join two names with a double underscore, sometimes followed by a
        /// single-underscore qualifier such as _Default, _Active or _Reference. Callers get the
        /// value string, not the identifier.
        /// </summary>
        public const string REL_GeometricModel__PlanSpace = "GeometricModel__PlanSpace";
        public const string REL_GeometricModel__ThreeDSpace = "GeometricModel__ThreeDSpace";
        public const string REL_GeometricModel__DynamicCrossSectionSpace = "GeometricModel__DynamicCrossSectionSpace";
        /// <summary>
        /// The _Default qualifier keeps this value distinct from REL_ThreeDSpace__DTMEntity further
        /// down, which has the same two names without it.
        /// </summary>
        public const string REL_ThreeDSpace__DTMEntity_Default = "ThreeDSpace__DTMEntity_Default";
        public const string REL_GeometricModel__GeometricModel_Reference = "GeometricModel__GeometricModel_Reference";
        public const string REL_SectionSpace__LinearEntity2dInPlan_IsDefinedBy = "SectionSpace__LinearEntity2dInPlan_IsDefinedBy";
        public const string REL_SectionSpace__ProfileByDTMOffsetRule_DefaultDTM = "SectionSpace__ProfileByDTMOffsetRule_DefaultDTM";
        public const string REL_SectionSpace__LinearEntity2dInSectionNameSet = "SectionSpace__LinearEntity2dInSectionNameSet";
        /// <summary>
        /// Identifier and value differ: the value reads ProfileEntity2dInSectionNameSet where the
        /// identifier has ProfileEntityInSectionNameSet, and callers receive the value form.
        /// </summary>
        public const string REL_SectionSpace__ProfileEntityInSectionNameSet = "SectionSpace__ProfileEntity2dInSectionNameSet";
        public const string REL_AttachedSectionSpace__SectionSpace = "AttachedSectionSpace__SectionSpace";
        public const string REL_LongSectionSpace__ProfilePointEntityInSectionNameSet = "LongSectionSpace__ProfilePointEntityInSectionNameSet";
        public const string REL_SuperElevationSpace__LinearEntity2dInPlan_IsDefinedBy = "SuperElevationSpace__LinearEntity2dInPlan_IsDefinedBy";
        public const string REL_SuperElevationSpace__SuperElevationLaneEntityNameSet = "SuperElevationSpace__SuperElevationLaneEntityNameSet";
        public const string REL_SuperElevationLaneEntity__SuperElevationLaneEntityRule = "SuperElevationLaneEntity__SuperElevationLaneEntityRule";
        public const string REL_LinearAssociatedSpace__LinearEntity2dInPlan_IsDefinedBy = "LinearAssociatedSpace__LinearEntity2dInPlan_IsDefinedBy";
        public const string REL_AttachedLinearAssociatedSpace__LinearAssociatedSpace = "AttachedLinearAssociatedSpace__LinearAssociatedSpace";
        public const string REL_CrossSectionDrawingSpace__LinearEntity2dInPlan = "CrossSectionDrawingSpace__LinearEntity2dInPlan";
        public const string REL_CrossSectionDrawingSpace__GeometricModel = "CrossSectionDrawingSpace__GeoemtricModel";
        public const string REL_GeometricSpace__GeometricEntity = "GeometricSpace__GeometricEntity";
        public const string REL_ThreeDSpace__DTMEntity = "ThreeDSpace__DTMEntity";
        public const string REL_ThreeDSpace__MeshSurfaceEntity = "ThreeDSpace__MeshSurfaceEntity";
        public const string REL_ThreeDSpace__ScalableMeshEntity = "ThreeDSpace__ScalableMeshEntity";
        /// <summary>
        /// Differs from REL_GeometricSpace__GeometricEntity only by the _Explicit qualifier, so the
        /// two strings stay distinct only through that suffix.
        /// </summary>
        public const string REL_GeometricSpace__GeometricEntity_Explicit = "GeometricSpace__GeometricEntity_Explicit";
        public const string REL_GeometricSpace__GeometricObjectStatus = "GeometricSpace__GeometricObjectStatus";
        public const string REL_GeometricEntity__ObjectStatus = "GeometricEntity__ObjectStatus";
        public const string REL_GeometricModel__CorridorSet = "GeometricModel__CorridorSet";
        /// <summary>
        /// This and the following six names share the GeometricContainer__ prefix and differ only
        /// in the name-set part after it.
        /// </summary>
        public const string REL_GeometricContainer__GeometricComponentNameSet = "GeometricContainer__GeometricComponentNameSet";
        public const string REL_GeometricContainer__PointEntityNameSet = "GeometricContainer__PointEntityNameSet";
        public const string REL_GeometricContainer__LinearEntityNameSet = "GeometricContainer__LinearEntityNameSet";
        public const string REL_GeometricContainer__SurfaceEntityNameSet = "GeometricContainer__SurfaceEntityNameSet";
        public const string REL_GeometricContainer__SolidEntityNameSet = "GeometricContainer__SolidEntityNameSet";
        public const string REL_GeometricContainer__CellEntityNameSet = "GeometricContainer__CellEntityNameSet";
        public const string REL_GeometricContainer__FeaturizedEntityNameSet = "GeometricContainer__FeaturizedEntityNameSet";
        public const string REL_GeometricModel__SuperElevationSectionNameSet = "GeometricModel__SuperElevationSectionNameSet";
        public const string REL_GeometricModel__CantEntityNameSet = "GeometricModel__CantEntityNameSet";
        public const string REL_GeometricModel__SightVisibilitySectionNameSet = "GeometricModel__SightVisibilitySectionNameSet";
        public const string REL_SightVisibilitySectionNamedEntity__GeometricSpace = "SightVisibilitySectionNamedEntity__GeometricSpace";
        public const string REL_SightVisibilitySectionNamedEntity__SurfaceReference = "SightVisibilitySectionNamedEntity__SurfacerReference";
        public const string REL_SightVisibilitySectionNamedEntity__DesignSurfaceReference = "SightVisibilitySectionNamedEntity__DesignSurfaceReference";
        public const string REL_SightVisibilitySectionNamedEntity__CenterlineReferenceLinearEntity2dInPlan = "SightVisibilitySectionNamedEntity__CenterlineReferenceLinearEntity2dInPlan";
        public const string REL_SightVisibilitySectionNamedEntity__EyePositionReferenceLinearEntity2dInPlan = "SightVisibilitySectionNamedEntity__EyePositionReferenceLinearEntity2dInPlan";
        public const string REL_SightVisibilitySectionNamedEntity__ObjectPositionReferenceLinearEntity2dInPlan = "SightVisibilitySectionNamedEntity__ObjectPositionReferenceLinearEntity2dInPlan";
        public const string REL_ImportedEntities__ImportedEntity = "ImportedEntities__ImportedEntity";
        public const string REL_ImportedEntity__Entity = "ImportedEntity__Entity";
        public const string REL_PlanSpace__ImportedEntities = "PlanSpace__ImportedEntities";
        public const string REL_GeometricComponent__GeometricComponent_Nesting = "GeometricComponent__GeometricComponent_Nesting";
        public const string REL_PointOrderedList__PointEntity2dInPlan = "PointOrderedList__PointEntity2dInPlan";
        public const string REL_PointListWithProperties__PointEntity2d = "PointListWithProperties__PointEntity2d";
        public const string REL_LinearElement__StationingEntity = "LinearElement__StationingEntity";
        public const string REL_ShadowEntity__GeometricEntity = "ShadowEntity__GeometricEntity";
        public const string REL_LinearEntity2dInPlanShadow__IntervalMarkerDefinitionRuleInterest = "LinearEntity2dInPlanShadow__IntervalMarkerDefinitionRuleInterest";
        public const string REL_LinearEntity2dInPlan__StationingEntity = "LinearEntity2dInPlan__StationingEntity";
        public const string REL_ProfileByProjectingLinEnt3dSlopeRule__VariableSlopeDefinitionEntity = "ProfileByProjectingLinEnt3dSlopeRule__VariableSlopeDefinitionEntity";
        public const string REL_ProfileByProjectingLinEnt3dComplexSlopeRule__VariableSlopeEntity = "ProfileByProjectingLinEnt3dComplexSlopeRule__VariableSlopeEntity";
        public const string REL_LinElemToLinElemVariableOffsetRule__VariableWideningEntity = "LinElemToLinElemVariableOffsetRule__VariableWideningEntity";
        public const string REL_LinElemToLinElemWideningRule__VariableWideningEntity = "LinElemToLinElemWideningRule__VariableWideningEntity";
        /// <summary>
        /// This and the next three names all start with LinearEntity2dInPlan__ and are told apart
        /// only by the text after the double underscore.
        /// </summary>
        public const string REL_LinearEntity2dInPlan__LinearEntity3d_Active = "LinearEntity2dInPlan__LinearEntity3d_Active";
        public const string REL_LinearEntity2dInPlan__Active3dByPlanProfileRule = "LinearEntity2dInPlan__Active3dByPlanProfileRule";
        public const string REL_LinearEntity2dInPlan__TaggedLinearEntity3dByPlanProfileRule = "LinearEntity2dInPlan__TaggedLinearEntity3dByPlanProfileRule";
        public const string REL_LinearEntity2dInPlan__TaggedLinearEntity3d = "LinearEntity2dInPlan__TaggedLinearEntity3d";
        public const string REL_Active3dByPlanProfileRule__ProfileEntity = "Active3dByPlanProfileRule__ProfileEntity";
        public const string REL_StationingEntity__StationingEntityToLinearEntity2dInPlanRule = "StationingEntity__StationingEntityToLinearEntity2dInPlanRule";
        public const string REL_StationingEntity__StationEquation = "StationingEntity__StationEquation";
        public const string REL_StationingEquationEntity__DistanceAlongEntry = "StationingEquationEntity__DistanceAlongEntry";
        public const string REL_StationEquation__StationingEntity = "StationEquation__StationingEntity";
        public const string REL_PointEntity2dInPlan__PointEntity3d_Active = "PointEntity2dInPlan__PointEntity3d_Active";
        public const string REL_PointEntity2dInPlan__Active3dByPlanElevationRule = "PointEntity2dInPlan__Active3dByPlanElevationRule";
        public const string REL_PointOrderedList__PointGroup_Active = "PointOrderedList__PointGroup_Active";
        public const string REL_PointOrderedList__Active3dsByPlanElevationRule = "PointOrderedList__Active3dsByPlanElevationRule";
        public const string REL_StationingEquation__StationEquationRule = "StationingEquation__StationEquationRule";
        public const string REL_InternalStationingEquation__StationEquationRule = "InternalStationingEquation__StationEquationRule";
        public const string REL_CircularArcRule__CircleRule = "CircularArcRule__CircleRule";
        public const string REL_LineSegmentRule__LineRule = "LineSegmentRule__LineRule";
        /// <summary>
        /// Back and Ahead variants come in matching pairs for the transition, reverse transition
        /// and chamfer rules; each pair differs only in its final qualifier.
        /// </summary>
        public const string REL_TransitionRule__IntervalMarkerDefinitionRuleInterest_Back = "TransitionRule__IntervalMarkerDefinitionRuleInterest_Back";
        public const string REL_ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back = "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Back";
        public const string REL_ChamferRule__IntervalMarkerDefinitionRuleInterest_Back = "ChamferRule__IntervalMarkerDefinitionRuleInterest_Back";
        public const string REL_TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead = "TransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead";
        public const string REL_ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead = "ReverseTransitionRule__IntervalMarkerDefinitionRuleInterest_Ahead";
        public const string REL_ChamferRule__IntervalMarkerDefinitionRuleInterest_Ahead = "ChamferRule__IntervalMarkerDefinitionRuleInterest_Ahead";
        public const string REL_LinearEntity2d__IntervalDefinition = "LinearEntity2d__IntervalDefinition";
        public const string REL_LinearEntity2d__IntervalDefinitionRule = "LinearEntity2d__IntervalDefinitionRule";
        public const string REL_LinearEntity2d__LinearEntity2d_Interval = "LinearEntity2d__LinearEntity2d_Interval";
        public const string REL_LinearEntity2d__LinearEntity2d_IntervalPool = "LinearEntity2d__LinearEntity2d_IntervalPool";
        /// <summary>
        /// The value ends in Intervals, plural, while the identifier ends in Interval; the value is
        /// what callers get.
        /// </summary>
        public const string REL_IntervalDefinition__LinearEntity2d_Interval = "IntervalDefinition__LinearEntity2d_Intervals";
        public const string REL_ComplexLinElemToLinearEntity2dRuleEntry__ProfileEntity = "ComplexLinElemToLinearEntity2dRuleEntry__ProfileEntity";
        public const string REL_ConstrainedPointEntity2dRule__ReferencedLinearElement = "ConstrainedPointEntity2dRule__ReferencedLinearElement";
        public const string REL_ConstrainedPointEntity2d__ConstrainedPointEntity2dRule = "ConstrainedPointEntity2d__ConstrainedPointEntity2dRule";
        public const string REL_BaseGeometricRule__ConstrainedPointEntity2dRule_Owner = "BaseGeometricRule__ConstrainedPointEntity2dRule_Owner";
        public const string REL_BaseGeometricRule__ConstrainedPointEntity2dRule_NotMandatoryOwner = "BaseGeometricRule__ConstrainedPointEntity2dRule_NotMandatoryOwner";
        public const string REL_IntervalMarkerDefinitionRuleInterest__PointEntity2d_Holding = "IntervalMarkerDefinitionRuleInterest__PointEntity2d_Holding";
        public const string REL_ProfileLineSegmentRule__ProfileLineRule = "ProfileLineSegmentRule__ProfileLineRule";
        public const string REL_ProfileCurveRule__ProfileCurveBaseRule = "ProfileCurveRule__ProfileCurveBaseRule";
        public const string REL_VariableSlopeDefinitionEntity__DistanceAlongSlopeEntity = "VariableSlopeDefinitionEntity__DistanceAlongSlopeEntity";
        public const string REL_DistanceAlongSlopeEntity__VariableSlopeDefinitionEntity = "DistanceAlongSlopeEntity__VariableSlopeDefinitionEntity";
        public const string REL_VariableSlopeDefinitionEntity__BaseProfileEntityRule = "VariableSlopeDefinitionEntity__BaseProfileEntityRule";
        public const string REL_DistanceAlongSlopeEntity__DistanceAlongSlopeEntityRule = "DistanceAlongSlopeEntity__DistanceAlongSlopeEntityRule";
        public const string REL_DistanceAlongSideSlopeEntity__DistanceAlongSideSlopeEntityRule = "DistanceAlongSideSlopeEntity__DistanceAlongSideSlopeEntityRule";
        public const string REL_VariableSlopeSetEntity__VariableSlopeEntity = "VariableSlopeSetEntity__VariableSlopeEntity";
        public const string REL_VariableSlopeSetEntity__BaseProfileEntityRule = "VariableSlopeSetEntity__BaseProfileEntityRule";
        public const string REL_VariableSlopeEntity__VariableSlopeEntityRule = "VariableSlopeEntity__VariableSlopeEntityRule";
        public const string REL_VariableWideningSetEntity__VariableWideningEntity = "VariableWideningSetEntity__VariableWideningEntity";
        public const string REL_VariableWideningSetEntity__BaseProfileEntityRule = "VariableWideningSetEntity__BaseProfileEntityRule";
        public const string REL_VariableWideningEntity__VariableWideningEntityRule = "VariableWideningEntity__VariableWideningEntityRule";
        public const string REL_ComplexProfileToProfilesRule__ComplexProfileToProfilesRuleEntry = "ComplexProfileToProfilesRule__ComplexProfileToProfilesRuleEntry";
        /// <summary>
        /// Start of the corridor-related names; most begin with Corridor, BaseCorridorRule or
        /// CorridorRule before the double underscore.
        /// </summary>
        public const string REL_CorridorSet__Corridor = "CorridorSet__Corridor";
        public const string REL_BaseCorridorRule__CorridorDrop = "BaseCorridorRule__CorridorDrop";
        public const string REL_BaseCorridorRule__ParametricConstraint = "BaseCorridorRule__ParametricConstraint";
        public const string REL_BaseCorridorRule__PointControl = "BaseCorridorRule__PointControl";
        public const string REL_BaseCorridorRule__BaseLinEnt3dRule = "BaseCorridorRule__BaseLinEnt3dRule";
        public const string REL_CorridorRule__KeyStation = "CorridorRule__KeyStation";
        public const string REL_BaseCorridorRule__ECXMLFragment_TargetAliases = "BaseCorridorRule__ECXMLFragment_TargetAliases";
        public const string REL_BaseCorridorRule__TargetAliasNameSet = "BaseCorridorRule__TargetAliasNameSet";
        public const string REL_TargetAlias__GeometricEntity_Alias = "TargetAlias__GeometricEntity_Alias";
        public const string REL_BaseCorridorRule__ProfileEntity_Vertical = "BaseCorridorRule__ProfileEntity_Vertical";
        public const string REL_CorridorRule__EndConditionExceptions = "CorridorRule__EndConditionExceptions";
        public const string REL_CorridorRule__SecondaryAlignment = "CorridorRule__SecondaryAlignment";
        public const string REL_CorridorRule__CurveWidening = "CorridorRule__CurveWidening";
        public const string REL_Corridor__BaseCorridorRule = "Corridor__BaseCorridorRule";
        public const string REL_Corridor__Boundary = "Corridor__Boundary";
        public const string REL_Corridor__ExpandedBoundary = "Corridor__ExpandedBoundary";
        public const string REL_BaseCorridorRule__LinearEntity_Reference = "BaseCorridorRule__LinearEntity_Reference";
        public const string REL_Corridor__ComplexPolygon_Clipping = "Corridor__ComplexPolygon_Clipping";
        /// <summary>
        /// Contains two double-underscore separators, unlike most values in this list, so it yields
        /// three parts if split on that separator.
        /// </summary>
        public const string REL_Corridor__MeshSurface__Boolean = "Corridor__MeshSurface__Boolean";
        public const string REL_CorridorControlingRule__Corridor = "CorridorControlingRule__Corridor";
        public const string REL_DTMMeshComponent__DTMMeshByDTMEntityTemplateRule = "DTMMeshComponent__DTMMeshByDTMEntityTemplateRule";
        public const string REL_CivilCell__Boundary = "CivilCell__Boundary";
        public const string REL_TemplateDrop__Template = "TemplateDrop__Template";
        public const string REL_TemplateDrop__CivilObject = "TemplateDrop__CivilObject";
        public const string REL_TemplateDrop__LinElemToLinElemVariableOffsetRule = "TemplateDrop__LinElemToLinElemVariableOffsetRule";
        public const string REL_KeyStation__KeyStationRule = "KeyStation__KeyStationRule";
        public const string REL_Transition__Template_Start = "Transition__Template_Start";
        public const string REL_Transition__Template_Stop = "Transition__Template_Stop";
        public const string REL_Transition__XMLFragment = "Transition__XMLFragment";
        public const string REL_BaseCorridorElement__LinElemToLinElemStartEndDistanceRule_Partial = "BaseCorridorElement__LinElemToLinElemStartEndDistanceRule_Partial";
        public const string REL_BaseCorridorElement__BaseCorridorElementRule = "BaseCorridorElement__BaseCorridorElementRule";
        public const string REL_SuperElevationSection__SuperElevationSectionRule = "SuperElevationSection__SuperElevationSectionRule";
        public const string REL_SuperElevationSectionRule__SuperElevationNameSet = "SuperElevationSectionRule__SuperElevationNameSet";
        public const string REL_SuperElevationSectionRule__LinElemToLinElemStartEndDistanceRule_Partial = "SuperElevationSectionRule__LinElemToLinElemStartEndDistanceRule_Partial";
        public const string REL_SuperElevation__SuperElevationRule = "SuperElevation__SuperElevationRule";
        public const string REL_SuperElevationRule__SuperElevationTransition = "SuperElevationRule__SuperElevationTransition";
        public const string REL_SuperElevationTransition__SuperElevationTransitionRule = "SuperElevationTransition__SuperElevationTransitionRule";
        public const string REL_SpeedTable__SpeedSection = "SpeedTable__SpeedSection";
        public const string REL_SpeedSection__StationPoint = "SpeedSection__StationPoint";
        public const string REL_SpeedSection__DesignSpeed = "SpeedSection__DesignSpeed";
        public const string REL_SpeedTable__SpeedColumn = "SpeedTable__SpeedColumn";
        public const string REL_SpeedTable__SpeedLimit = "SpeedTable__SpeedLimit";
        public const string REL_SpeedLimit__StartStationPoint = "SpeedLimit__StartStationPoint";
        public const string REL_SpeedLimit__EndStationPoint = "SpeedLimit__EndStationPoint";
        public const string REL_StationPoint__ConstrainedPoint = "StationPoint__ConstrainedPoint";
        public const string REL_KeyStationListNameSet__LinearEntity2dInPlan = "KeyStationListNameSet__LinearEntity2dInPlan";
        public const string REL_KeyStationList__KeyStationPoint = "KeyStationList__KeyStationPoint";
        /// <summary>
        /// The CantEntity names, like the SpeedTable ones above, use the entity name as the part
        /// before the double underscore.
        /// </summary>
        public const string REL_CantEntity__CantStationPoint = "CantEntity__CantStationPoint";
        public const string REL_CantEntity__LinElemToLinElemStartEndDistanceRule_Partial = "CantEntity__LinElemToLinElemStartEndDistanceRule_Partial";
        public const string REL_CantEntity__ExistingLeftRail = "CantEntity__ExistingLeftRail";
        public const string REL_CantEntity__ExistingRightRail = "CantEntity__ExistingRightRail";
        public const string REL_CantStationPoint__ConstrainedPoint = "CantStationPoint__ConstrainedPoint";
        /// <summary>
        /// The seven DTMEntityByElementsRule names differ only in the element kind after the double
        /// underscore.
        /// </summary>
        public const string REL_DTMEntityByElementsRule__LinearEntity = "DTMEntityByElementsRule__LinearEntity";
        public const string REL_DTMEntityByElementsRule__PointEntity = "DTMEntityByElementsRule__PointEntity";
        public const string REL_DTMEntityByElementsRule__RuledSurfaceEntity = "DTMEntityByElementsRule__RuledSurfaceEntity";
        public const string REL_DTMEntityByElementsRule__MeshSurfaceEntity = "DTMEntityByElementsRule__MeshSurfaceEntity";
        public const string REL_DTMEntityByElementsRule__PointGroup = "DTMEntityByElementsRule__PointGroup";
        public const string REL_DTMEntityByElementsRule__Corridor = "DTMEntityByElementsRule__Corridor";
        public const string REL_DTMEntityByElementsRule__FlowModelComponent = "DTMEntityByElementsRule__FlowModelComponent";
        public const string REL_LinearPointCollectionEntity__LinearPointCollectionEntityPoints = "LinearPointCollectionEntity__LinearPointCollectionEntityPoints";
        public const string REL_LinearPointCollectionEntity__LinearEntity = "LinearPointCollectionEntity__LinearEntity";
        public const string REL_RuledSurface__FromLinearPointCollectionEntity = "RuledSurface__FromLinearPointCollectionEntity";
        public const string REL_RuledSurface__ToLinearPointCollectionEntity = "RuledSurface__ToLinearPointCollectionEntity";
        public const string REL_PointGroup__PointEntities = "PointGroup__PointEntities";
        public const string REL_ComplexPolygon__LinearEntity = "ComplexPolygon__LinearEntity";
        public const string REL_DTMEntity__DTMUserTag = "DTMEntity__DTMUserTag";
        public const string REL_DTMEntitySource__ObjectStatus = "DTMEntitySource__ObjectStatus";
        public const string REL_DTMEntityGraphicFilterSource__DTMFilter = "DTMEntityGraphicFilterSource__DTMFilter";
        public const string REL_DTMEntityGraphicFilterSource__DTMFilterGroup = "DTMEntityGraphicFilterSource__DTMFilterGroup";
        public const string REL_DTMEntityRule__DTMEntity = "DTMEntityRule__DTMEntity";
        public const string REL_DTMEntityInterpolationSource__PointFilter = "DTMEntityInterpolationSource__PointFilter";
        public const string REL_DTMEntityImportSource__DTMGeographicCoordinateSystem = "DTMEntityImportSource__DTMGeographicCoordinateSystem";
        public const string REL_DTMEntityImportSource__DTMImportFilter = "DTMEntityImportSource__DTMImportFilter";
        public const string REL_DTMEntityInterpolationSource__PointFilterGroup = "DTMEntityInterpolationSource__PointFilterGroup";
        public const string REL_DTMEntity__DTMEntitySource = "DTMEntity__DTMEntitySource";
        public const string REL_DTMEntity__DTMEntity_VoidIsland = "DTMEntity__DTMEntity_VoidIsland";
        public const string REL_DTMEntityGraphicFilterSource__DTMEntityByElementsRule = "DTMEntityGraphicFilterSource__DTMEntityByElementsRule";
        public const string REL_DTMSlopeTraceComponent__GeometryAspect = "DTMSlopeTraceComponent__GeometryAspect";
        public const string REL_DTMPondAnalysisComponent__GeometryAspect = "DTMPondAnalysisComponent__GeometryAspect";
        public const string REL_FlowModelComponent__FlowModelFromDTMRule = "FlowModelComponent__FlowModelFromDTMRule";
        public const string REL_FlowModelFromDTMRule__PointEntity = "FlowModelFromDTMRule__PointEntity";
        #endregion
        /// <summary>
        /// Not a relationship name: a dotted root name placed among them. As a const it is copied
        /// into callers like the others.
        /// </summary>
        public const string LOCALIZABLE_STRINGS_RESOURCES_ROOT = "Bentley.RalmeNo.GeometryModel.LocalizableStrings";


        #region ECRelationship
        /// <summary>
        /// A second group of relationship names, written in the same double-underscore pattern as
        /// the first.
        /// </summary>
        public const string REL_PlaceCircleRule__CircleRule = "PlaceCircleRule__CircleRule";
        public const string REL_EqualSpacePointAlongElementRule__BaseEqualSpacedPointRule = "EqualSpacePointAlongElementRule__BaseEqualSpacedPointRule";
        /// <summary>
        /// The identifier says ThreeDCutView while the value begins with UnfoldedClipView; code
        /// using this constant receives the value string.
        /// </summary>
        public const string REL_ThreeDCutView__GeometricSpace = "UnfoldedClipView__GeometricSpace";
        /// <summary>
        /// Both Portal constants have values that begin with PortalEntity__, and
        /// REL_Portal_ParametricCell uses a single underscore in its identifier while its value
        /// uses the double one.
        /// </summary>
        public const string REL_Portal__PortalRule = "PortalEntity__PortalRule";
        public const string REL_Portal_ParametricCell = "PortalEntity__ParametricCellEntity";
        /// <summary>
        /// Uses the same single-underscore qualifier form, here _Master, as names such as _Active
        /// and _Default above.
        /// </summary>
        public const string REL_SlaveGraphic__Entity_Master = "SlaveGraphic__Entity_Master";

        #endregion
    }
    #endregion

}
