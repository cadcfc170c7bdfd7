/*
 * Describes the concrete TargetAlias class to the EC lightweight layer, with a creation method for
 * new instances, two scalar properties and one list relationship. The Class getter builds
 * everything once. After that, the EC layer calls the private static delegates, passing the
 * TargetAlias as instanceData and the property index as propertyData, and each delegate switches
 * on that index. UseClosest maps to a boolean property, and the alias type maps to an Int32
 * property through casts of the TargetAliasType enum. The alias list is exposed only for the
 * TargetAlias__GeometricEntity_Alias relationship in the forward direction.
 */
using System.Collections;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
        public class ECTargetAliasBinder
        {
            static private ModelLightweightClass m_class;
            public static ModelLightweightClass Class
            {
                get
                {
                    if (null == m_class)
                    {
                        // Create is used, not CreateAbstract, and TargetAlias.Create is handed
                        // over as the method that makes new instances; the base is the
                        // named-entity embedded binder's class.
                        m_class = ModelLightweightClass.Create<TargetAlias>(CLASS_TargetAlias, ECClassBinder<Bentley.RalmeNo.Model.EC.ECNamedEntityEmbeddedBinder>.Class, TargetAlias.Create);
                        // GetObjectList and SetObjectList below decide which relationship and
                        // direction they answer.
                        m_class.SetObjectListDelegates(new SetObjectListDelegate(SetObjectList), new GetObjectListDelegate(GetObjectList));

                        // Use closest
                        LightweightBooleanType.ValueDelegate getUseClosestDelegate = new LightweightBooleanType.ValueDelegate(GetBooleanDelegate);
                        LightweightBooleanType.SetDelegate setUseClosestDelegate = new LightweightBooleanType.SetDelegate(SetBooleanDelegate);
                        LightweightBooleanType booleanType = new LightweightBooleanType(getUseClosestDelegate, setUseClosestDelegate);
                        // Index 1 is the value the boolean delegates see as propertyData.
                        LightweightProperty prop = new LightweightProperty(PROP_TargetAlias_UseClosest, booleanType, (int)PropertyIndex.TargetAlias_UseClosest);
                        m_class.Add(prop);

                        // Type
                        LightweightInt32Type.ValueDelegate getIntDelegate = new LightweightInt32Type.ValueDelegate(GetIntegerDelegate);
                        LightweightInt32Type.SetDelegate setIntDelegate = new LightweightInt32Type.SetDelegate(SetIntegerDelegate);
                        LightweightInt32Type intType = new LightweightInt32Type(getIntDelegate, setIntDelegate);
                        // Index 2 routes the integer delegates to TargetAliasType.
                        prop = new LightweightProperty(PROP_TargetAlias_Type, intType, (int)PropertyIndex.TargetAlias_Type);
                        m_class.Add(prop);
                    }

                    return m_class;
                }
            }

                // ----------------------------------------------------------------------------
                //
                private const string CLASS_TargetAlias = "TargetAlias";
                public const string PROP_TargetAlias_UseClosest = "UseClosest";
                /// <summary>
                /// Type is the EC name of the TargetAliasType member.
                /// </summary>
                public const string PROP_TargetAlias_Type = "Type";

                // ----------------------------------------------------------------------------
                //
                private enum PropertyIndex
                {
                    /// <summary>
                    /// Starts at 1, so 0 matches no case: an unknown index makes the getters return
                    /// false or 0, and the setters do nothing.
                    /// </summary>
                    TargetAlias_UseClosest = 1,
                    TargetAlias_Type = 2,
                }

                // ----------------------------------------------------------------------------
                //
                private static IList GetObjectList(object instance, DirectedRelationship relation)
                {
                    IList list = null;

                    // Both the exact relationship name and the Forward direction are required; the
                    // backward side, or any other relationship, gets null.
                    if (relation.RelationshipClass.Name == "TargetAlias__GeometricEntity_Alias" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        list = (instance as TargetAlias).AliasList;

                    return list;
                }

                // ----------------------------------------------------------------------------
                //
                private static void SetObjectList(object instance, DirectedRelationship relation, IList list)
                {
                    // Same test as GetObjectList, so a list is stored only when it could also be
                    // read back.
                    if (relation.RelationshipClass.Name == "TargetAlias__GeometricEntity_Alias" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
                        (instance as TargetAlias).AliasList = list;
                }

                // ----------------------------------------------------------------------------
                //
                private static void SetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, bool value)
                {
                        // Only UseClosest is handled; other indexes leave the alias untouched.
                        switch((int) propertyData)
                        {
                                case (int) PropertyIndex.TargetAlias_UseClosest:
                                        (instanceData as TargetAlias).UseClosest = value;
                                        break;
                        }
                }

                // ----------------------------------------------------------------------------
                //
                static private bool GetBooleanDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
                {
                        switch((int) propertyData)
                        {
                                case (int) PropertyIndex.TargetAlias_UseClosest:
                                        return (instanceData as TargetAlias).UseClosest;
                        }
                        // Indexes other than UseClosest read as false.
                        return false;
                }

                // ----------------------------------------------------------------------------
                //
                private static void SetIntegerDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
                {
                        // Only the Type index is handled; the received int is cast to
                        // TargetAliasType and stored.
                        switch((int) propertyData)
                        {
                                case (int) PropertyIndex.TargetAlias_Type:
                                        (instanceData as TargetAlias).TargetAliasType = (TargetAliasType) value;
                                        break;
                        }
                }

                // ----------------------------------------------------------------------------
                //
                static private int GetIntegerDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
                {
                        switch((int) propertyData)
                        {
                                case (int) PropertyIndex.TargetAlias_Type:
                                        // Returned as the enum's underlying number;
                                        // SetIntegerDelegate casts that number back, so a value
                                        // written as 2 reads back as 2.
                                        return (int) (instanceData as TargetAlias).TargetAliasType;
                        }
                        return 0;
                }
        }
}
