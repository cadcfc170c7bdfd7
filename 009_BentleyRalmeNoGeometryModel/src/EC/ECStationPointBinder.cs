/*
 * Exposes StationPoint objects as a lightweight EC class derived from the entity class, built on
 * first access to Class and cached in m_class. It registers two double properties and one Int32
 * property, each tagged with a PropertyIndex value. The typed get and set delegates switch on that
 * value to read or write the matching StationPoint member. The object-holder delegates link the
 * point to its constrained point through the forward direction of one relationship. Properties are
 * added before the holder delegates, all inside the one-time build.
 */
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.XML;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.GeometryNET;
using BD = Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Model.Utilities;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema.XML;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// defines the binder for the <see cref="StationPoint"/> object.
    /// </summary>
    internal class ECStationPointBinder
    {
        /// <summary>
        /// Numbering starts at 0: Station is 0, SubComponentParameter 1 and SubComponentIndex 2,
        /// unlike the 1-based enum in ECConstrainedPointEntity2dBinder.
        /// </summary>
        private enum PropertyIndex
        {
            Station,
            SubComponentParameter,
            SubComponentIndex
        }

        private const string CLASS_StationPoint = "StationPoint";
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Names carry a StationPoint_ prefix, so EC code sees StationPoint_Station rather than
        /// Station.
        /// </summary>
        private const string PROP_StationPoint_Station = "StationPoint_Station";
        private const string PROP_StationPoint_SubComponentParameter = "StationPoint_SubComponentParameter";
        private const string PROP_StationPoint_SubComponentIndex = "StationPoint_SubComponentIndex";
        /// <summary>
        /// Gets the ECClass object defined by this binder class.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    // Parent is the entity class from ECClassBinder<ECEntityBinder>;
                    // StationPoint.Create is passed as the factory for new instances.
                    m_class = ModelLightweightClass.Create<StationPoint>(CLASS_StationPoint, ECClassBinder<ECEntityBinder>.Class, false, StationPoint.Create);

                    // double properties
                    LightweightDoubleType.ValueDelegate getDoubleDelegate = new LightweightDoubleType.ValueDelegate(GetDoubleDelegate);
                    // A single double type built from these delegates serves both double
                    // properties; the PropertyIndex tag tells them apart.
                    LightweightDoubleType.SetDelegate setDoubleDelegate = new LightweightDoubleType.SetDelegate(SetDoubleDelegate);
                    LightweightDoubleType doubleType = new LightweightDoubleType(getDoubleDelegate, setDoubleDelegate);

                    // Station is read from the constrained point; writing it is ignored, since the
                    // point is placed through its relationship.
                    m_class.Add(new LightweightProperty(ECStationPointBinder.PROP_StationPoint_Station, doubleType, PropertyIndex.Station));
                    m_class.Add(new LightweightProperty(ECStationPointBinder.PROP_StationPoint_SubComponentParameter, doubleType, PropertyIndex.SubComponentParameter));

                    //integer properties
                    LightweightInt32Type.ValueDelegate getIntDelegate = new LightweightInt32Type.ValueDelegate(GetIntDelegate);
                    // Int32 type for the one integer property, using its own get and set
                    // delegates.
                    LightweightInt32Type.SetDelegate setIntDelegate = new LightweightInt32Type.SetDelegate(SetIntDelegate);
                    LightweightInt32Type intType = new LightweightInt32Type(getIntDelegate, setIntDelegate);

                    m_class.Add(new LightweightProperty(ECStationPointBinder.PROP_StationPoint_SubComponentIndex, intType, PropertyIndex.SubComponentIndex));

                    // Holder delegates are attached once, inside the same one-time build as the
                    // properties.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                }
                return m_class; 
            } 
        }

        /// <summary>
        /// called when getting a double property no the object.
        /// </summary>
        static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // Example: a read of SubComponentParameter arrives with propertyData 1 and returns the
            // point's SubComponentParameter.
            int index = (int)propertyData;

            switch ((PropertyIndex)index)
            {
                case PropertyIndex.Station:
                    return (instanceData as StationPoint).Station;
                case PropertyIndex.SubComponentParameter:
                    return (instanceData as StationPoint).SubComponentParameter;
            }
            // Any index not matched above reads as 0.0.
            return 0.0;
        }

        static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
        {
            int index = (int)propertyData;

            // Only SubComponentParameter is written; any other index returns with the point
            // unchanged.
            switch ((PropertyIndex)index)
            {
                case PropertyIndex.SubComponentParameter:
                    (instanceData as StationPoint).SubComponentParameter = value;
                    return;
            }
        }

        static int GetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            int index = (int)propertyData;

            // SubComponentIndex arrives as 2, the only index this delegate handles.
            switch ((PropertyIndex)index)
            {
                case PropertyIndex.SubComponentIndex:
                    return (instanceData as StationPoint).SubComponentIndex;
            }
            // Any other index reads as 0.
            return 0;
        }

        static void SetIntDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
        {
            int index = (int)propertyData;

            // Only SubComponentIndex is stored; other indexes leave the point unchanged.
            switch ((PropertyIndex)index)
            {
                case PropertyIndex.SubComponentIndex:
                    (instanceData as StationPoint).SubComponentIndex = value;
                    return;
            }
        }
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder objectHolder = null;

            StationPoint sp = instance as StationPoint;
            // Null is returned for non-StationPoint instances, other relationship names or the
            // backward direction.
            if (sp != null && relation.RelationshipClass.Name == "StationPoint__ConstrainedPoint" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                return sp.ConstrainedPointHolder;
            }

            return objectHolder;
        }

        static void SetObjectHolder(object instance, DirectedRelationship relation,
           IObjectHolder holder)
        {
            StationPoint sp = instance as StationPoint;
            // The holder is stored only in the forward StationPoint__ConstrainedPoint case; every
            // other call is ignored without an assertion.
            if (sp != null && relation.RelationshipClass.Name == "StationPoint__ConstrainedPoint" && relation.RelatedDirection == RelatedInstanceDirection.Forward)
            {
                sp.ConstrainedPointHolder = holder;
                return;
            }
        }
    }
}
