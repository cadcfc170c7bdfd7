/*
 * Binds several terrain-model rule types to lightweight EC classes so the EC layer can read and
 * write them. Each binder builds its ModelLightweightClass lazily on the first read of its Class
 * property, passing an EC class name, the Class of a base binder and a factory method. The binder
 * for DTMEntityByElementsRule also defines seven referencing relationship classes from the rule to
 * its input entities. Its get and set delegates route each of those relationships to a list on the
 * rule object. Two other binders attach property accessors: an option-valued EdgeOption, and two
 * integer properties that are told apart by their EC property name.
 */
using Bentley.Building.GraphicalFilters;
using Bentley.Building.Regression;
using Bentley.Building.Sun;
using Bentley.RalmeNo.Arrangement;
using Bentley.RalmeNo.BoringsModel;
using Bentley.RalmeNo.Footpaths;
using Bentley.RalmeNo.GeometryModel.Bcurve;
using Bentley.RalmeNo.GeometryModel.Building.EC;
using Bentley.RalmeNo.GeometryModel.Drawing.EC;
using Bentley.RalmeNo.GeometryModel.GeometryBuilder;
using Bentley.RalmeNo.GeometryModel.GeometryValidations;
using Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC;
using Bentley.RalmeNo.GeometryModel.SharedGeometry.EC;
using Bentley.RalmeNo.GraphicalFilters.Terrain.Objects;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.Data.Ec;
using Bentley.RalmeNo.Objects.Rules;
using Bentley.EC.Persistence.Query;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeoServices;
using Bentley.TerrainModelNET;
using System;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    #region DTMEntityByElementsRule class

    /// <summary>
    /// Rule for more flexible dtm creation
    /// </summary>
    public class ECDTMEntityByElementsRuleBinder
        {
        #region CLASS_DTMEntityByElementsRule Definition

        /// <summary>
        /// EC class name handed to ModelLightweightClass.Create when the class is first built.
        /// </summary>
        private const string CLASS_DTMEntityByElementsRule = "DTMEntityByElementsRule";

        /// <summary>
        /// Cached class. It stays null until the first read of Class builds it, and later reads
        /// return the same object.
        /// </summary>
        private static ModelLightweightClass m_class = null;
        /// <summary>
        /// ECClass for DTMEntityByElementsRule
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Reading ECDTMEntitySourceRuleBinder.Class here builds the base class first
                    // if it has not been built yet. DTMEntityByElementsRule.Create is the factory
                    // the lightweight class uses to make rule objects.
                    m_class = ModelLightweightClass.Create<DTMEntityByElementsRule>(CLASS_DTMEntityByElementsRule, ECDTMEntitySourceRuleBinder.Class, DTMEntityByElementsRule.Create);
                    // Hooks the two switch methods below into the class. The EC layer then reads
                    // and assigns the matching list on the rule object for each of the seven
                    // relationship classes defined in AddRelations.
                    m_class.SetObjectListWithPropertiesDelegates(SetObjectListWithProperties, GetObjectListWithProperties);
                    }
                return m_class;
                }
            }

        #endregion
        #region From ECInstance

        #endregion
        #region To ECInstance

        #endregion

        #region Relations

        /// <summary>
        /// Relationship class names. They are passed to AddRelationship and also used as case
        /// labels in GetObjectListWithProperties and SetObjectListWithProperties, so any rename
        /// must be made in both places or the lists stop being found.
        /// </summary>
        const string RELCLASS_Rule_LinearEntity = "DTMEntityByElementsRule__LinearEntity";
        const string RELCLASS_Rule_PointEntity = "DTMEntityByElementsRule__PointEntity";
        const string RELCLASS_Rule_RuledSurfaceEntity = "DTMEntityByElementsRule__RuledSurfaceEntity";
        const string RELCLASS_Rule_MeshSurfaceEntity = "DTMEntityByElementsRule__MeshSurfaceEntity";
        const string RELCLASS_Rule_Corridor = "DTMEntityByElementsRule__Corridor";
        const string RELCLASS_Rule_PointGroup = "DTMEntityByElementsRule__PointGroup";
        const string RELCLASS_Rule_Flow = "DTMEntityByElementsRule__FlowModelComponent";

        /// <summary>
        /// Registers the same ten properties on a relationship class through ModelRelationshipInfo:
        /// four long, three string, two integer and one double. As a result, every link from the
        /// rule to one of its inputs carries this per-link data. Each of the seven relationships in
        /// AddRelations gets this identical set.
        /// </summary>
        static void AddProperties(IECRelationshipClass relClass)
            {
            ModelRelationshipInfoClassHandle ci = ModelRelationshipInfo.AddClass(relClass);
            ci.AddProperty("CUT", ECObjects.ECObjects.LongType);
            ci.AddProperty("FID", ECObjects.ECObjects.StringType);
            ci.AddProperty("EF", ECObjects.ECObjects.IntegerType);
            ci.AddProperty("F", ECObjects.ECObjects.IntegerType);
            ci.AddProperty("FK", ECObjects.ECObjects.StringType);
            ci.AddProperty("MUT", ECObjects.ECObjects.LongType);
            ci.AddProperty("SUT", ECObjects.ECObjects.StringType);
            ci.AddProperty("TS", ECObjects.ECObjects.DoubleType);
            ci.AddProperty("FMCUT", ECObjects.ECObjects.LongType);
            ci.AddProperty("L3D", ECObjects.ECObjects.IntegerType);
            }


        /// <summary>
        /// Add relations to schema
        /// </summary>
        /// <param name="schema"></param>
        public static void AddRelations(IECSchema schema)
            {
            // Rule with Roadway
            IECRelationshipClass link_Rule_Input_LinearEntity = ECHelpers.AddRelationship(schema, RELCLASS_Rule_LinearEntity, StrengthType.Referencing, Class, Cardinality.OneToOne, new[] { ECLinearEntity3dBinder.Class, ECLinearEntity2dInPlanBinder.Class }, Cardinality.OneToOne);
            // The linear-entity link (its source is this rule; its target may be either a 3d
            // linear entity or a 2d in-plan linear entity). It receives the common configuration:
            // the target has properties, reference modifications are not propagated to the target,
            // the target may be in another model, the target is a dependency, and the unresolved
            // check is ignored on the source.
            ECHelpers.SetRelationshipTargetHasProperties(link_Rule_Input_LinearEntity);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(link_Rule_Input_LinearEntity.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(link_Rule_Input_LinearEntity, true);
            ECHelpers.SetRelationshipConstraintIsDependency(link_Rule_Input_LinearEntity.Target);
            ECHelpers.SetIgnoreUnresolvedCheck(link_Rule_Input_LinearEntity.Source);
            AddProperties(link_Rule_Input_LinearEntity);

            // Point-entity link, configured with the same five helper calls as the linear-entity
            // link.
            IECRelationshipClass link_Rule_Input_PointEntity = ECHelpers.AddRelationship(schema, RELCLASS_Rule_PointEntity, StrengthType.Referencing, Class, Cardinality.OneToOne, new[] { ECPointEntity3dBinder.Class }, Cardinality.OneToOne);
            ECHelpers.SetRelationshipTargetHasProperties(link_Rule_Input_PointEntity);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(link_Rule_Input_PointEntity.Target);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(link_Rule_Input_PointEntity, true);
            ECHelpers.SetRelationshipConstraintIsDependency(link_Rule_Input_PointEntity.Target);
            ECHelpers.SetIgnoreUnresolvedCheck(link_Rule_Input_PointEntity.Source);
            AddProperties(link_Rule_Input_PointEntity);

            // Ruled-surface link. It is the only one of the seven with OneToMany cardinality on
            // the rule side. It also skips the CanReferenceAnotherModel and
            // NoReferenceModificationPropagation calls that the other six make.
            IECRelationshipClass link_Rule_Input_RuledSurfaceEntity = ECHelpers.AddRelationship(schema, RELCLASS_Rule_RuledSurfaceEntity, StrengthType.Referencing, Class, Cardinality.OneToMany, new[] { ECRuledSurfaceEntityBinder.Class }, Cardinality.OneToOne);
            ECHelpers.SetRelationshipTargetHasProperties(link_Rule_Input_RuledSurfaceEntity);
            ECHelpers.SetRelationshipConstraintIsDependency(link_Rule_Input_RuledSurfaceEntity.Target);
            ECHelpers.SetIgnoreUnresolvedCheck(link_Rule_Input_RuledSurfaceEntity.Source);
            AddProperties(link_Rule_Input_RuledSurfaceEntity);

            // Mesh-surface link, configured like the linear-entity link.
            IECRelationshipClass link_Rule_Input_MeshSurfaceEntity = ECHelpers.AddRelationship(schema, RELCLASS_Rule_MeshSurfaceEntity, StrengthType.Referencing, Class, Cardinality.OneToOne, new[] { ECMeshSurfaceEntityBinder.Class }, Cardinality.OneToOne);
            ECHelpers.SetRelationshipTargetHasProperties(link_Rule_Input_MeshSurfaceEntity);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(link_Rule_Input_MeshSurfaceEntity, true);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(link_Rule_Input_MeshSurfaceEntity.Target);
            ECHelpers.SetRelationshipConstraintIsDependency(link_Rule_Input_MeshSurfaceEntity.Target);
            ECHelpers.SetIgnoreUnresolvedCheck(link_Rule_Input_MeshSurfaceEntity.Source);
            AddProperties(link_Rule_Input_MeshSurfaceEntity);

            // Corridor link, configured like the linear-entity link.
            IECRelationshipClass link_Rule_Input_Corridor = ECHelpers.AddRelationship(schema, RELCLASS_Rule_Corridor, StrengthType.Referencing, Class, Cardinality.OneToOne, new[] { ECCorridorBinder.Class }, Cardinality.OneToOne);
            ECHelpers.SetRelationshipTargetHasProperties(link_Rule_Input_Corridor);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(link_Rule_Input_Corridor, true);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(link_Rule_Input_Corridor.Target);
            ECHelpers.SetRelationshipConstraintIsDependency(link_Rule_Input_Corridor.Target);
            ECHelpers.SetIgnoreUnresolvedCheck(link_Rule_Input_Corridor.Source);
            AddProperties(link_Rule_Input_Corridor);

            // Point-group link, configured like the linear-entity link.
            IECRelationshipClass link_Rule_Input_PointGroup = ECHelpers.AddRelationship(schema, RELCLASS_Rule_PointGroup, StrengthType.Referencing, Class, Cardinality.OneToOne, new[] { ECPointGroupBinder.Class }, Cardinality.OneToOne);
            ECHelpers.SetRelationshipTargetHasProperties(link_Rule_Input_PointGroup);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(link_Rule_Input_PointGroup, true);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(link_Rule_Input_PointGroup.Target);
            ECHelpers.SetRelationshipConstraintIsDependency(link_Rule_Input_PointGroup.Target);
            ECHelpers.SetIgnoreUnresolvedCheck(link_Rule_Input_PointGroup.Source);
            AddProperties(link_Rule_Input_PointGroup);

            // Flow-model-component link, configured like the linear-entity link.
            IECRelationshipClass link_Rule_Input_Flow = ECHelpers.AddRelationship(schema, RELCLASS_Rule_Flow, StrengthType.Referencing, Class, Cardinality.OneToOne, new[] { ECFlowModelComponentBinder.Class }, Cardinality.OneToOne);
            ECHelpers.SetRelationshipTargetHasProperties(link_Rule_Input_Flow);
            ECHelpers.SetRelationshipConstraintCanReferenceAnotherModel(link_Rule_Input_Flow, true);
            ECHelpers.SetRelationshipConstraintNoReferenceModificationPropagation(link_Rule_Input_Flow.Target);
            ECHelpers.SetRelationshipConstraintIsDependency(link_Rule_Input_Flow.Target);
            ECHelpers.SetIgnoreUnresolvedCheck(link_Rule_Input_Flow.Source);
            AddProperties(link_Rule_Input_Flow);

            }

        /// <summary>
        /// Maps a relationship to the rule's list that holds its related instances. The lookup uses
        /// the relationship class name, and a list is returned only in the forward direction, from
        /// rule to input. For example, "DTMEntityByElementsRule__Corridor" read forward returns
        /// CorridorList. The backward direction, or any other relationship name, falls through and
        /// returns null. The instance must be a DTMEntityByElementsRule, or the cast throws
        /// InvalidCastException.
        /// </summary>
        static IListWithProperties GetObjectListWithProperties(object instance, DirectedRelationship relation)
            {
            // Never assigned, so the final return yields null. Every match returns directly from
            // inside the switch.
            IListWithProperties result = null;
            switch (relation.RelationshipClass.Name)
                {
                case RELCLASS_Rule_LinearEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((DTMEntityByElementsRule)instance).ElementList;
                    break;
                case RELCLASS_Rule_PointEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((DTMEntityByElementsRule)instance).PointList;
                    break;
                case RELCLASS_Rule_RuledSurfaceEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((DTMEntityByElementsRule)instance).RuledSurfaceList;
                    break;
                case RELCLASS_Rule_MeshSurfaceEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((DTMEntityByElementsRule)instance).MeshSurfaceList;
                    break;
                case RELCLASS_Rule_PointGroup:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((DTMEntityByElementsRule)instance).PointGroupList;
                    break;
                case RELCLASS_Rule_Corridor:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((DTMEntityByElementsRule)instance).CorridorList;
                    break;
                case RELCLASS_Rule_Flow:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        return ((DTMEntityByElementsRule)instance).FlowModelComponentList;
                    break;
                }
            return result;
            }

        /// <summary>
        /// Counterpart of GetObjectListWithProperties. For a forward relationship, it replaces the
        /// whole list property on the rule with the given list. The backward direction and unknown
        /// names are ignored without error. It has the same cast precondition on the instance.
        /// </summary>
        static void SetObjectListWithProperties(object instance, DirectedRelationship relation, IListWithProperties list)
            {
            switch (relation.RelationshipClass.Name)
                {
                case RELCLASS_Rule_LinearEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((DTMEntityByElementsRule)instance).ElementList = list;
                    break;
                case RELCLASS_Rule_PointEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((DTMEntityByElementsRule)instance).PointList = list;
                    break;
                case RELCLASS_Rule_RuledSurfaceEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((DTMEntityByElementsRule)instance).RuledSurfaceList = list;
                    break;
                case RELCLASS_Rule_MeshSurfaceEntity:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((DTMEntityByElementsRule)instance).MeshSurfaceList = list;
                    break;
                case RELCLASS_Rule_PointGroup:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((DTMEntityByElementsRule)instance).PointGroupList = list;
                    break;
                case RELCLASS_Rule_Corridor:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((DTMEntityByElementsRule)instance).CorridorList = list;
                    break;
                case RELCLASS_Rule_Flow:
                    if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        ((DTMEntityByElementsRule)instance).FlowModelComponentList = list;
                    break;
                }
            }
        #endregion
        }
    #endregion

    #region DTMEntityByDeltaDTMRule class

    /// <summary>
    /// Rule for more flexible dtm creation
    /// </summary>
    public class ECDTMEntityByDeltaDTMRuleBinder
        {
        #region CLASS_DTMEntityByDeltaDTMRule Definition

        /// <summary>
        /// EC class name for the delta-DTM rule.
        /// </summary>
        private const string CLASS_DTMEntityByDeltaDTMRule = "DTMEntityByDeltaDTMRule";

        private static ModelLightweightClass m_class = null;
        /// <summary>
        /// ECClass for DTMEntityByDeltaDTMRule
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Derives from ECBaseDTMEntityDeltaRuleBinder.Class and adds no properties or
                    // relationships of its own.
                    m_class = ModelLightweightClass.Create<DTMEntityByDeltaDTMRule>(CLASS_DTMEntityByDeltaDTMRule, ECBaseDTMEntityDeltaRuleBinder.Class, DTMEntityByDeltaDTMRule.Create);
                    }
                return m_class;
                }
            }
        #endregion

        }
    #endregion

    #region DTMEntityVolumeByDTMEntitiesRule class

    /// <summary>
    /// Rule for more flexible dtm creation
    /// </summary>
    public class ECDTMEntityVolumeByDTMEntitiesRuleBinder
        {
        #region CLASS_DTMEntityVolumeByDTMEntitiesRule Definition

        /// <summary>
        /// EC class name for the volume-by-entities rule.
        /// </summary>
        private const string CLASS_DTMEntityVolumeByDTMEntitiesRule = "DTMEntityVolumeByDTMEntitiesRule";

        private static ModelLightweightClass m_class = null;
        /// <summary>
        /// ECClass for DTMEntityVolumeByDTMEntitiesRule
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Derives from ECBaseDTMEntityVolumeRuleBinder.Class and adds nothing further.
                    m_class = ModelLightweightClass.Create<DTMEntityVolumeByDTMEntitiesRule>(CLASS_DTMEntityVolumeByDTMEntitiesRule, ECBaseDTMEntityVolumeRuleBinder.Class, DTMEntityVolumeByDTMEntitiesRule.Create);
                    }
                return m_class;
                }
            }

        #endregion
        }
    #endregion

    #region DTMEntityVolumeByPlaneRule class

    /// <summary>
    /// Rule for more flexible dtm creation
    /// </summary>
    public class ECDTMEntityVolumeByPlaneRuleBinder
        {
        #region CLASS_DTMEntityVolumeByPlaneRule Definition

        /// <summary>
        /// EC class name for the volume-by-plane rule.
        /// </summary>
        private const string CLASS_DTMEntityVolumeByPlaneRule = "DTMEntityVolumeByPlaneRule";

        private static ModelLightweightClass m_class = null;
        /// <summary>
        /// ECClass for DTMEntityVolumeByPlaneRule
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Shares its base, ECBaseDTMEntityVolumeRuleBinder.Class, with the
                    // volume-by-entities rule and adds nothing further.
                    m_class = ModelLightweightClass.Create<DTMEntityVolumeByPlaneRule>(CLASS_DTMEntityVolumeByPlaneRule, ECBaseDTMEntityVolumeRuleBinder.Class, DTMEntityVolumeByPlaneRule.Create);
                    }
                return m_class;
                }
            }

        #endregion

        #region From ECInstance

        #endregion


        #region To ECInstance

        #endregion

        #region Relations

        #endregion
        }
    #endregion

    /// <summary>
    /// Binder for the complex DTM rule. Besides the class itself, it exposes one option-valued
    /// property, EdgeOption, backed by the rule's OptionEntry&lt;DTMEdgeOption&gt;.
    /// </summary>
    internal class ECComplexDTMEntityByDTMEntitiesRuleBinder
        {
        #region CLASS_ComplexDTMEntityByDTMEntitiesRule Definition
        private const string CLASS_ComplexDTMEntityByDTMEntitiesRule = "ComplexDTMEntityByDTMEntitiesRule";

        private static ModelLightweightClass m_class = null;

        /// <summary>
        /// ECClass for ComplexDTMEntityByDTMEntitiesRule
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Uses the same base class as DTMEntityByElementsRule:
                    // ECDTMEntitySourceRuleBinder.Class.
                    m_class = ModelLightweightClass.Create<ComplexDTMEntityByDTMEntitiesRule>(CLASS_ComplexDTMEntityByDTMEntitiesRule, ECDTMEntitySourceRuleBinder.Class, ComplexDTMEntityByDTMEntitiesRule.Create);
                    LightweightOptionType.ValueDelegate getOption = GetOptionDelegate;
                    LightweightOptionType.SetDelegate setOption = SetOptionDelegate;
                    // The option type pairs the get and set delegates. The PropertyIndex passed to
                    // the property on the next line is handed back to them as propertyData, which
                    // is how they pick the property.
                    LightweightOptionType lightweightOptionType = new LightweightOptionType(getOption, setOption);
                    LightweightProperty edgeOptionOption = new LightweightProperty(PROP_ComplexDTMEntityByDTMEntitiesRule_EdgeOption, lightweightOptionType, PropertyIndex.EdgeOption);
                    m_class.Add(edgeOptionOption);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// EC name of the edge option property. Unlike the entry binder below, the delegates here
        /// select the property by the PropertyIndex tag, not by this name.
        /// </summary>
        private const string PROP_ComplexDTMEntityByDTMEntitiesRule_EdgeOption = "EdgeOption";

        /// <summary>
        /// Tag values passed as propertyData. EdgeOption is 1.
        /// </summary>
        private enum PropertyIndex
            {
            EdgeOption = 1
            }

        /// <summary>
        /// Returns the OptionEntryHandle of the rule's current EdgeOption entry. Any other
        /// PropertyIndex yields a null handle. instanceData must be a
        /// ComplexDTMEntityByDTMEntitiesRule; otherwise the as-cast gives null and reading
        /// EdgeOption throws NullReferenceException.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case ECComplexDTMEntityByDTMEntitiesRuleBinder.PropertyIndex.EdgeOption:
                    {
                    ComplexDTMEntityByDTMEntitiesRule complexDTMEntityByDTMEntitiesRule = instanceData as ComplexDTMEntityByDTMEntitiesRule;
                    OptionEntry<DTMEdgeOption> edgeOption = complexDTMEntityByDTMEntitiesRule.EdgeOption;
                    optionEntryHandle = edgeOption.OptionEntryHandle;
                    return;
                    }
                default:
                    break;
                }
            optionEntryHandle = null;
            return;
            }

        /// <summary>
        /// Wraps the incoming handle in a new OptionEntry&lt;DTMEdgeOption&gt; and assigns it,
        /// replacing the rule's previous entry. Any other PropertyIndex is ignored. The same
        /// instance precondition as the getter applies.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
            {
            PropertyIndex propertyIndex = (PropertyIndex)propertyData;
            switch (propertyIndex)
                {
                case ECComplexDTMEntityByDTMEntitiesRuleBinder.PropertyIndex.EdgeOption:
                    {
                    ComplexDTMEntityByDTMEntitiesRule complexDTMEntityByDTMEntitiesRule = instanceData as ComplexDTMEntityByDTMEntitiesRule;
                    complexDTMEntityByDTMEntitiesRule.EdgeOption = new OptionEntry<DTMEdgeOption>(value);
                    break;
                    }
                default:
                    break;
                }
            }
        #endregion

        #region From ECInstance

        #endregion


        #region To ECInstance

        #endregion

        #region Relations

        #endregion
        }
    #region ComplexDTMToDTMEntityRuleEntry class

    /// <summary>
    /// Rule for more flexible dtm creation
    /// </summary>
    public class ECComplexDTMToDTMEntityRuleEntryBinder
        {
        #region CLASS_ComplexDTMToDTMEntityRuleEntry Definition

        /// <summary>
        /// EC class name for the rule-entry class.
        /// </summary>
        private const string CLASS_ComplexDTMToDTMEntityRuleEntry = "ComplexDTMToDTMEntityRuleEntry";

        private static ModelLightweightClass m_class = null;
        /// <summary>
        /// ECClass for ComplexDTMToDTMEntityRuleEntry
        /// </summary>
        public static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    // Derives from ECTimeStampedRuleInterestBinder.Class and then adds two integer
                    // properties: MergeAppendOption and Index.
                    m_class = ModelLightweightClass.Create<ComplexDTMToDTMEntityRuleEntry>(CLASS_ComplexDTMToDTMEntityRuleEntry, ECTimeStampedRuleInterestBinder.Class, ComplexDTMToDTMEntityRuleEntry.Create);
                    LightweightProperty intProperty = null;
                    // One Int32 type instance is shared by both properties. The delegates tell
                    // them apart by the property's name.
                    LightweightInt32Type lightweightInt32Type = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                    intProperty = new LightweightProperty(PROP_ComplexDTMToDTMEntityRuleEntry_MergeAppendOption, lightweightInt32Type, PropertyIndex.MergeAppendOption);
                    m_class.Add(intProperty);
                    intProperty = new LightweightProperty(PROP_ComplexDTMToDTMEntityRuleEntry_Index, lightweightInt32Type, PropertyIndex.Index);
                    m_class.Add(intProperty);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Reads an integer by switching on the EC property name taken from propVal.Property, so
        /// the PropertyIndex tag is not consulted. MergeAppendOption is an enum and is returned as
        /// its int value. An unrecognised name returns 0. instanceData must be a
        /// ComplexDTMToDTMEntityRuleEntry, or the property read throws NullReferenceException.
        /// </summary>
        private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
            string name = ((IECNamed)propVal.Property).Name;
            switch (name)
                {
                case ECComplexDTMToDTMEntityRuleEntryBinder.PROP_ComplexDTMToDTMEntityRuleEntry_MergeAppendOption:
                    {
                    ComplexDTMToDTMEntityRuleEntry complexDTMToDTMEntityRuleEntry = instanceData as ComplexDTMToDTMEntityRuleEntry;
                    return (int)complexDTMToDTMEntityRuleEntry.MergeAppendOption;
                    }
                case ECComplexDTMToDTMEntityRuleEntryBinder.PROP_ComplexDTMToDTMEntityRuleEntry_Index:
                    {
                    ComplexDTMToDTMEntityRuleEntry complexDTMToDTMEntityRuleEntry2 = instanceData as ComplexDTMToDTMEntityRuleEntry;
                    return complexDTMToDTMEntityRuleEntry2.Index;
                    }
                default:
                    break;
                }
            return 0;
            }

        /// <summary>
        /// Writes an integer by property name. For MergeAppendOption the int is cast to
        /// ComplexDTMEntityByDTMEntitiesRule.MergeAppendEnum; C# enum casts accept any int, so a
        /// value matching no member is stored as given. An unrecognised name is ignored.
        /// </summary>
        private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
            {
            string name = ((IECNamed)propVal.Property).Name;
            switch (name)
                {
                case ECComplexDTMToDTMEntityRuleEntryBinder.PROP_ComplexDTMToDTMEntityRuleEntry_MergeAppendOption:
                    {
                    ComplexDTMToDTMEntityRuleEntry complexDTMToDTMEntityRuleEntry = instanceData as ComplexDTMToDTMEntityRuleEntry;
                    complexDTMToDTMEntityRuleEntry.MergeAppendOption = (ComplexDTMEntityByDTMEntitiesRule.MergeAppendEnum)value;
                    break;
                    }
                case ECComplexDTMToDTMEntityRuleEntryBinder.PROP_ComplexDTMToDTMEntityRuleEntry_Index:
                    {
                    ComplexDTMToDTMEntityRuleEntry complexDTMToDTMEntityRuleEntry2 = instanceData as ComplexDTMToDTMEntityRuleEntry;
                    complexDTMToDTMEntityRuleEntry2.Index = value;
                    break;
                    }
                default:
                    break;
                }
            }

        /// <summary>
        /// These names double as case labels in GetInt32Delegate and SetInt32Delegate, so changing
        /// one changes which property the delegates serve.
        /// </summary>
        private const string PROP_ComplexDTMToDTMEntityRuleEntry_MergeAppendOption = "MergeAppendOption";

        private const string PROP_ComplexDTMToDTMEntityRuleEntry_Index = "Index";

        /// <summary>
        /// Tags attached to the two properties: MergeAppendOption is 1 and Index is implicitly 2.
        /// The int delegates do not read them.
        /// </summary>
        private enum PropertyIndex
            {
            MergeAppendOption = 1,
            Index
            }
        #endregion
        #region From ECInstance


        #endregion

        #region To ECInstance

        #endregion

        #region Relations

        #endregion
        }
    #endregion
    }
