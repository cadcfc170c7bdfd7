/*
 * Each class here maps one model type to a lightweight EC class, which it builds on the first read
 * of its static Class property and caches in a static field. A concrete class gets a factory
 * delegate for new instances, while an abstract class gets only a name and a parent. Reading a
 * derived binder's Class reads the parent binder's Class, so parent classes are built before their
 * children. Two parameter binders also add a double property through getter and setter delegates,
 * and the station binder adds a unit-conversion delegate.
 */
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Lightweight = Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    // Binders of the model classes the schema factory registers and no binder file declared; each binds its class
    // under the binder of the class it derives from, as the neighbouring binders do.

    public class ECPointFeaturizedEntityBinder
        {
        /// <summary>
        /// The EC class name this binder registers under; instances are named by this string and
        /// not by the C# type, so it must match the schema class name.
        /// </summary>
        private const string CLASS_PointFeaturizedEntity = "PointFeaturizedEntity";
        /// <summary>
        /// Null until the first read of Class, then the one cached class object for the rest of the
        /// process.
        /// </summary>
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // The null check means the class is built only on the first read; later reads
                // return the same object without touching the parent again.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<PointFeaturizedEntity>(CLASS_PointFeaturizedEntity, ECClassBinder<ECGeometricEntityBinder>.Class);
                return m_class;
                }
            }
        }

    public class ECPointOrderedListBinder
        {
        private const string CLASS_PointOrderedList = "PointOrderedList";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // The parent is the abstract binder above, so a first read here builds it too. For
                // example, with both caches empty, reading this Class builds PointFeaturizedEntity
                // under GeometricEntity, then PointOrderedList under it; a second read returns the
                // cached object at once.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<PointOrderedList>(CLASS_PointOrderedList, ECPointFeaturizedEntityBinder.Class, () => PointOrderedList.Create());
                return m_class;
                }
            }
        }

    public class ECPointEntity2dInPlanBinder
        {
        private const string CLASS_PointEntity2dInPlan = "PointEntity2dInPlan";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // Only this 2d point class is parented on ECPointEntity2dBinder; the plan point is
                // a specialisation of the general 2d point entity.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<PointEntity2dInPlan>(CLASS_PointEntity2dInPlan, ECPointEntity2dBinder.Class, () => PointEntity2dInPlan.Create());
                return m_class;
                }
            }
        }

    public class ECLinearEntity2dInPlanShadowBinder
        {
        private const string CLASS_LinearEntity2dInPlanShadow = "LinearEntity2dInPlanShadow";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // The factory is a method group here rather than a lambda; both forms pass the
                // class a delegate for creating instances, and the method group only compiles if
                // Create's signature matches that delegate.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<LinearEntity2dInPlanShadow>(CLASS_LinearEntity2dInPlanShadow, ECLinearEntity2dInPlanBinder.Class, LinearEntity2dInPlanShadow.Create);
                return m_class;
                }
            }
        }

    public class ECSolidEntityBinder
        {
        private const string CLASS_SolidEntity = "SolidEntity";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // SolidEntity sits directly under GeometricEntity as a concrete class, a sibling
                // of the abstract PointFeaturizedEntity rather than below it.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<SolidEntity>(CLASS_SolidEntity, ECClassBinder<ECGeometricEntityBinder>.Class, () => SolidEntity.Create());
                return m_class;
                }
            }
        }

    public class ECSuperElevationSpaceBinder
        {
        private const string CLASS_SuperElevationSpace = "SuperElevationSpace";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<SuperElevationSpace>(CLASS_SuperElevationSpace, ECTwoDSpaceBinder.Class, SuperElevationSpace.Create);
                return m_class;
                }
            }
        }

    public class ECSuperElevationLaneEntityNameSetBinder
        {
        private const string CLASS_SuperElevationLaneEntityNameSet = "SuperElevationLaneEntityNameSet";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // The parent is read through the generic ECClassBinder, as for the other geometric
                // and rule bases in this file.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<SuperElevationLaneEntityNameSet>(CLASS_SuperElevationLaneEntityNameSet,
                                                    ECClassBinder<ECNamedEntitySetReferencingBinder>.Class, SuperElevationLaneEntityNameSet.Create);
                return m_class;
                }
            }
        }

    public class ECStationingEntityToLinearEntity2dInPlanRuleBinder
        {
        private const string CLASS_StationingEntityToLinearEntity2dInPlanRule = "StationingEntityToLinearEntity2dInPlanRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // This rule inherits from the constrained point owner rule, so it is registered
                // under that binder's class.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<StationingEntityToLinearEntity2dInPlanRule>(CLASS_StationingEntityToLinearEntity2dInPlanRule,
                                                    ECBaseConstrainedPointOwnerRuleBinder.Class, StationingEntityToLinearEntity2dInPlanRule.Create);
                return m_class;
                }
            }
        }

    public class ECBaseStartAndEndLinElemRefHorizontalRuleBinder
        {
        private const string CLASS_BaseStartAndEndLinElemRefHorizontalRule = "BaseStartAndEndLinElemRefHorizontalRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // CreateAbstract takes no factory, so no instance of this class itself can be
                // made; only derived rule classes get instances.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<BaseStartAndEndLinElemRefHorizontalRule>(CLASS_BaseStartAndEndLinElemRefHorizontalRule, ECBaseLinElemHorizontalRuleBinder.Class);
                return m_class;
                }
            }
        }

    public class ECPnt2dRelativeRotationRuleBinder
        {
        private const string CLASS_Pnt2dRelativeRotationRule = "Pnt2dRelativeRotationRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // Placed under the enhanced rule class, not under the horizontal rule bases above.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<Pnt2dRelativeRotationRule>(CLASS_Pnt2dRelativeRotationRule, ECClassBinder<ECEnhancedRuleBinder>.Class, Pnt2dRelativeRotationRule.Create);
                return m_class;
                }
            }
        }

    // Active3d rules: the abstract base and the rules that make a 3d entity from another 3d one, from a plan and a
    // profile, or from a plan and an elevation.
    internal class ECActive3dRuleBinder
        {
        private const string CLASS_Active3dRule = "Active3dRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // No parent is passed, so this abstract class is the root of the Active3d rules;
                // every other rule in this group reaches it directly or through
                // Linear3dByPlanProfileRule.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<Active3dRule>(CLASS_Active3dRule);
                return m_class;
                }
            }
        }

    internal class ECActive3dByExisting3dRuleBinder
        {
        private const string CLASS_Active3dByExisting3dRule = "Active3dByExisting3dRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // A concrete rule directly under the Active3d root, reading the root through
                // ECClassBinder.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<Active3dByExisting3dRule>(CLASS_Active3dByExisting3dRule, ECClassBinder<ECActive3dRuleBinder>.Class, Active3dByExisting3dRule.Create);
                return m_class;
                }
            }
        }

    internal class ECLinear3dByPlanProfileRuleBinder
        {
        private const string CLASS_Linear3dByPlanProfileRule = "Linear3dByPlanProfileRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // An abstract middle level: both plan-and-profile rules below are registered under
                // it, so the first of them to be read builds this class and, through it, the root.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<Linear3dByPlanProfileRule>(CLASS_Linear3dByPlanProfileRule, ECClassBinder<ECActive3dRuleBinder>.Class);
                return m_class;
                }
            }
        }

    internal class ECActive3dByPlanProfileRuleBinder
        {
        private const string CLASS_Active3dByPlanProfileRule = "Active3dByPlanProfileRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // Reading this Class builds three levels on a cold start: Active3dRule, then
                // Linear3dByPlanProfileRule, then this rule.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<Active3dByPlanProfileRule>(CLASS_Active3dByPlanProfileRule, ECLinear3dByPlanProfileRuleBinder.Class, Active3dByPlanProfileRule.Create);
                return m_class;
                }
            }
        }

    internal class ECTaggedLinear3dByPlanProfileRuleBinder
        {
        private const string CLASS_TaggedLinear3dByPlanProfileRule = "TaggedLinear3dByPlanProfileRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<TaggedLinear3dByPlanProfileRule>(CLASS_TaggedLinear3dByPlanProfileRule, ECLinear3dByPlanProfileRuleBinder.Class, TaggedLinear3dByPlanProfileRule.Create);
                return m_class;
                }
            }
        }

    internal class ECActive3dByPlanElevationRuleBinder
        {
        private const string CLASS_Active3dByPlanElevationRule = "Active3dByPlanElevationRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // Created with only a name and a factory and no parent argument, unlike the rules
                // above, so it is not placed under Active3dRule by this call.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<Active3dByPlanElevationRule>(CLASS_Active3dByPlanElevationRule, Active3dByPlanElevationRule.Create);
                return m_class;
                }
            }
        }

    internal class ECActive3dsByPlanElevationRuleBinder
        {
        private const string CLASS_Active3dsByPlanElevationRule = "Active3dsByPlanElevationRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // Also created with no parent argument, the same way as the single-entity
                // plan-and-elevation rule.
                if (m_class == null)
                    m_class = ModelLightweightClass.Create<Active3dsByPlanElevationRule>(CLASS_Active3dsByPlanElevationRule, Active3dsByPlanElevationRule.Create);
                return m_class;
                }
            }
        }

    // Parameters and their rules: slope is a ratio (no unit conversion), station a distance (scaled with the
    // coordinates, as the distance parameter is).
    public class ECSlopeParameterRuleBinder
        {
        private const string CLASS_SlopeParameterRule = "SlopeParameterRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // Abstract, so only derived slope rules have instances; the parent is the
                // geometric entity referencing rule.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<SlopeParameterRule>(CLASS_SlopeParameterRule, ECGeometricEntityReferencingRuleBinder.Class);
                return m_class;
                }
            }
        }

    public class ECStationParameterRuleBinder
        {
        private const string CLASS_StationParameterRule = "StationParameterRule";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // Same shape as the slope rule binder; the station rule gets no conversion
                // delegate of its own here.
                if (m_class == null)
                    m_class = ModelLightweightClass.CreateAbstract<StationParameterRule>(CLASS_StationParameterRule, ECGeometricEntityReferencingRuleBinder.Class);
                return m_class;
                }
            }
        }

    internal class ECSlopeParameterBinder
        {
        private const string CLASS_SlopeParameter = "SlopeParameter";
        private const string PROP_SlopeParameter_Slope = "Slope";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                // The property is added inside the same null branch that builds the class, so it
                // is attached once; adding it outside the branch would add a duplicate on every
                // read.
                if (m_class == null)
                    {
                    m_class = ModelLightweightClass.Create<SlopeParameter>(CLASS_SlopeParameter, ECParameterBinder.Class, () => SlopeParameter.Create());
                    // The getter and setter read and write the Slope field of the instance data
                    // directly. They assume the object is a SlopeParameter: for any other type the
                    // as-cast yields null and the access throws NullReferenceException.
                    Lightweight.LightweightDoubleType dt = new Lightweight.LightweightDoubleType(
                        (instanceData, propertyData, arrayIndex, propVal) => (instanceData as SlopeParameter).Slope,
                        (instanceData, propertyData, arrayIndex, propVal, value) => (instanceData as SlopeParameter).Slope = value);
                    // The property name is the EC name under which the Slope value is read and
                    // written.
                    m_class.Add(new Lightweight.LightweightProperty(PROP_SlopeParameter_Slope, dt, null));
                    }
                return m_class;
                }
            }
        }

    internal class ECStationParameterBinder
        {
        private const string CLASS_StationParameter = "StationParameter";
        private const string PROP_StationParameter_Station = "Station";
        private static ModelLightweightClass m_class;
        public static ModelLightweightClass Class
            {
            get
                {
                if (m_class == null)
                    {
                    // Built under the parameter class with a lambda factory, then given its
                    // property and conversion delegate before the first read returns.
                    m_class = ModelLightweightClass.Create<StationParameter>(CLASS_StationParameter, ECParameterBinder.Class, () => StationParameter.Create());
                    Lightweight.LightweightDoubleType dt = new Lightweight.LightweightDoubleType(
                        (instanceData, propertyData, arrayIndex, propVal) => (instanceData as StationParameter).Station,
                        (instanceData, propertyData, arrayIndex, propVal, value) => (instanceData as StationParameter).Station = value);
                    m_class.Add(new Lightweight.LightweightProperty(PROP_StationParameter_Station, dt, null));
                    // Registered on the class itself, so each StationParameter instance is scaled
                    // by ConvertUnits when a unit conversion is run.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                    }
                return m_class;
                }
            }

        /// <summary>
        /// Scales the station in place by the coordinate scale factor. For example, a station of
        /// 100 with a factor of 0.3048 becomes 30.48; since the value is overwritten, running the
        /// conversion twice scales it twice.
        /// </summary>
        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
            {
            (instanceData as StationParameter).Station *= conversionInfo.CoordinateScaleFactor;
            // Changed is returned even when the factor is 1 and the value stays the same.
            return ConversionResult.Changed;
            }
        }
    }
