/*
 * Exposes ConstrainedPointEntity2d objects as a lightweight EC class derived from the class of
 * ECPointEntity2dBinder. The Class getter builds the class on first access and caches it in
 * m_class. It registers two double and two boolean properties, each tagged with a PropertyIndex
 * value. That value comes back as propertyData to the shared typed get and set delegates, which
 * switch on it to reach the entity. The object-holder delegates link the entity to its rule
 * through the forward direction of one relationship.
 */
using System.Linq;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.GeometryNET;
using BD = Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Model.Utilities;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema.XML;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Defines the class binder for the <see cref="ConstrainedPointEntity2d"/> object.
    /// </summary>
    public class ECConstrainedPointEntity2dBinder
    {
        /// <summary>
        /// Each value is attached to its property when registered and returned to the delegates as
        /// propertyData. Numbering starts at 1, so TangentDirection is 1, IsProjectionCorrect 2,
        /// DistanceAlong 3 and UseExtendedGeometry 4.
        /// </summary>
        enum PropertyIndex
        {
            TangentDirection = 1,
            IsProjectionCorrect,
            DistanceAlong,
            UseExtendedGeometry
        }

        /// <summary>
        /// Name of the EC class; the PROP_ constants below are the property names EC code sees.
        /// </summary>
        private const string CLASS_ConstrainedPointEntity2d = "ConstrainedPointEntity2d";
        private const string PROP_ConstrainedPointEntity2d_TangentDirection = "TangentDirection";
        private const string PROP_ConstrainedPointEntity2d_DistanceAlong = "DistanceAlong";
        private const string PROP_ConstrainedPointEntity2d_IsProjectionCorrect = "IsProjectionCorrect";
        private const string PROP_ConstrainedPointEntity2d_ReverseStatus = "ReverseStatus";
        private const string PROP_ConstrainedPointEntity2d_UseExtendedGeometry = "UseExtendedGeometry";
        /// <summary>
        /// Null until the first read of Class builds it; every later read returns this same
        /// instance.
        /// </summary>
        private static ModelLightweightClass m_class;
        /// <summary>
        /// Returns the class derived from <see cref="ECPointEntity2dBinder"/>.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                // Construction and registration run once, so properties and delegates are never
                // added twice to the cached class.
                if (m_class == null)
                {
                    // Using ECPointEntity2dBinder.Class as parent gives this class the point
                    // entity's inherited members; ConstrainedPointEntity2d.Create is passed as the
                    // factory for new instances.
                    m_class = ModelLightweightClass.Create<ConstrainedPointEntity2d>(CLASS_ConstrainedPointEntity2d, ECPointEntity2dBinder.Class, ConstrainedPointEntity2d.Create);
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                    // One double type, built from the shared delegates, serves both double
                    // properties; the PropertyIndex tag on each property tells the delegates which
                    // one is meant.
                    LightweightDoubleType.ValueDelegate getDoubleDelegate = new LightweightDoubleType.ValueDelegate(GetDoubleDelegate);
                    LightweightDoubleType.SetDelegate setDoubleDelegate = new LightweightDoubleType.SetDelegate(SetDoubleDelegate);
                    LightweightDoubleType doubleType = new LightweightDoubleType(getDoubleDelegate, setDoubleDelegate);

                    m_class.Add(new LightweightProperty(ECConstrainedPointEntity2dBinder.PROP_ConstrainedPointEntity2d_TangentDirection, doubleType, PropertyIndex.TangentDirection));
                    // DistanceAlong is backed by the entity's PreviousDistanceAlong, as the get
                    // and set delegates show.
                    m_class.Add(new LightweightProperty(ECConstrainedPointEntity2dBinder.PROP_ConstrainedPointEntity2d_DistanceAlong, doubleType, PropertyIndex.DistanceAlong));

                    // Same pattern as the doubles: one boolean type shared by both boolean
                    // properties, told apart by PropertyIndex.
                    LightweightBooleanType.ValueDelegate getBoolDelegate = new LightweightBooleanType.ValueDelegate(GetBoolDelegate);
                    LightweightBooleanType.SetDelegate setBoolDelegate = new LightweightBooleanType.SetDelegate(SetBoolDelegate);
                    LightweightBooleanType boolType = new LightweightBooleanType(getBoolDelegate, setBoolDelegate);

                    m_class.Add(new LightweightProperty(ECConstrainedPointEntity2dBinder.PROP_ConstrainedPointEntity2d_IsProjectionCorrect, boolType, PropertyIndex.IsProjectionCorrect));
                    m_class.Add(new LightweightProperty(ECConstrainedPointEntity2dBinder.PROP_ConstrainedPointEntity2d_UseExtendedGeometry, boolType, PropertyIndex.UseExtendedGeometry));
                }
                return m_class;
            }
        }

        static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Example: a read of DistanceAlong arrives with propertyData 3, which selects the
            // PreviousDistanceAlong case below.
            int index = (int)propertyData;

            switch ((PropertyIndex)index)
            {
                case PropertyIndex.TangentDirection:
                    return (instanceData as ConstrainedPointEntity2d).TangentDirection;

                case PropertyIndex.DistanceAlong:
                    return (instanceData as ConstrainedPointEntity2d).PreviousDistanceAlong;
            }
            // Any index not matched above reads as 0.0.
            return 0.0;
        }

        static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            int index = (int)propertyData;

            // Each matched case writes one entity member and returns; unmatched indexes leave the
            // entity unchanged.
            switch ((PropertyIndex)index)
            {
                case PropertyIndex.TangentDirection:
                    (instanceData as ConstrainedPointEntity2d).TangentDirection = value;
                    return;

                case PropertyIndex.DistanceAlong:
                    (instanceData as ConstrainedPointEntity2d).PreviousDistanceAlong = value;
                    return;
            }
        }

        static bool GetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue)
        {
            int index = (int)propertyData;

            // Only UseExtendedGeometry is read from the entity here; every other index falls
            // through to false.
            switch ((PropertyIndex)index)
            {
                case PropertyIndex.UseExtendedGeometry:
                    return (instanceData as ConstrainedPointEntity2d).UseExtendedGeometry;
            }
            return false;
        }

        static void SetBoolDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propValue, bool value)
        {
            int index = (int)propertyData;

            switch ((PropertyIndex)index)
            {
                // The write goes through the entity's SetUseExtendedGeometry method rather than a
                // property assignment.
                case PropertyIndex.UseExtendedGeometry:
                    (instanceData as ConstrainedPointEntity2d).SetUseExtendedGeometry(value);
                    return;
            }
        }
        /// <summary>
        /// Gets the object Holder for a relationship
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            // Only the forward direction of the entity-to-rule relationship is matched, returning
            // the entity's RuleHolder; any other relationship or direction yields null.
            if (relation.RelationshipClass.Name == "ConstrainedPointEntity2d__ConstrainedPointEntity2dRule" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                return ((ConstrainedPointEntity2d)instance).RuleHolder;
            }

            return objectHolder;
        }

        /// <summary>
        /// Sets the object Holder for a relationship
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation,
           IObjectHolder holder)
        {
            // Mirrors GetObjectHolder: the same relationship and direction store the holder in
            // RuleHolder; any other case reaches the debug assertion below and is otherwise
            // ignored.
            if (relation.RelationshipClass.Name == "ConstrainedPointEntity2d__ConstrainedPointEntity2dRule" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                ((ConstrainedPointEntity2d)instance).RuleHolder = holder;
                return;
            }

            // let the base class take care of it
            System.Diagnostics.Debug.Assert(false, "Should not get here");
        }
    }
}
