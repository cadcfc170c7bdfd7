/*
 * Describes, for the EC framework, the intersection points stored inside a
 * ProfileEntityToProfileEntityAssociatorRule. Each point is shown as a lightweight class with
 * three double properties (Station, SkewAngle, Elevation) and two point properties
 * (IntersectionPoint, TangentVector). Class builds that description once and binds one double type
 * and one point type to the static getter and setter delegates. At run time the framework hands
 * these delegates the rule as instance data, and arrayIndex chooses which of its points is meant.
 * A switch on the property name then picks the field. The setters append a fresh point whenever
 * arrayIndex is not below the rule's point count.
 */
using System;

using Bentley.RalmeNo.GeometryModel.Wrapper;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.GeometryModel.EC;

namespace Bentley.RalmeNo.GeometryModel.EC
    {   
    /// <summary>
    /// Provides a reflection of the ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint object type that is used by the EC File framework.
    /// </summary>
    public sealed class ECProfileEntityToProfileEntityAssociatorRuleIntersectionPointBinder
        {
        //Class Reflection for ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint
        private const string     CLASS_IntersectionPoint = "ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint";
        /// <summary>
        /// Each delegate compares propVal.Property.Name with these constants. If the names drift
        /// apart, a read falls through to its default value and a write is silently ignored.
        /// </summary>
        private const string     PROP_IntersectionPoint_Station = "ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint_Station"; //Don't localize
        private const string     PROP_IntersectionPoint_SkewAngle = "ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint_SkewAngle"; //Don't localize
        private const string     PROP_IntersectionPoint_Elevation = "ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint_Elevation"; //Don't localize
        private const string     PROP_IntersectionPoint_IntersectionPoint = "ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint_IntersectionPoint"; //Don't localize
        private const string     PROP_IntersectionPoint_TangentVector = "ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint_TangentVector"; //Don't localize

        ///<summary>
        ///RTTI lightweight class describing the ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint.
        ///</summary>
        public static LightweightClass Class
            {
            get
                {
                // Construction happens once, on the first read, and the same object is returned
                // from then on.
                if (m_class == null)
                    {
                    m_class = new LightweightClass (CLASS_IntersectionPoint);

                    // Both double fields and both point fields share these two types. The field to
                    // touch is picked later by name, not by type.
                    LightweightDoubleType    doubleType   = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    LightweightDPoint3dType  dPoint3dType = new LightweightDPoint3dType (GetDPoint3dDelegate, SetDPoint3dDelegate);

                    // All five properties get property data 0, and the delegates ignore
                    // propertyData, so they are told apart by name alone.
                    m_class.Add (new LightweightProperty (PROP_IntersectionPoint_Station, doubleType, 0));
                    m_class.Add (new LightweightProperty (PROP_IntersectionPoint_SkewAngle, doubleType, 0));
                    m_class.Add (new LightweightProperty (PROP_IntersectionPoint_Elevation, doubleType, 0));
                    m_class.Add (new LightweightProperty (PROP_IntersectionPoint_IntersectionPoint, dPoint3dType, 0));
                    m_class.Add (new LightweightProperty (PROP_IntersectionPoint_TangentVector, dPoint3dType, 0));
                    }

                return m_class;
                }
            }
        
        /// <summary>
        /// Looks up the point at arrayIndex on the rule and returns the double field named by the
        /// property. Any unmatched name returns 0.0.
        /// </summary>
        private static double GetDoubleDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            ProfileEntityToProfileEntityAssociatorRule   tupleInRecord = ((ProfileEntityToProfileEntityAssociatorRule)instanceData);

            ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);

            switch (propVal.Property.Name)
                {
                case PROP_IntersectionPoint_Station:       return intersectionPoint.Station;
                case PROP_IntersectionPoint_SkewAngle:           return intersectionPoint.SkewAngle;
                case PROP_IntersectionPoint_Elevation:            return intersectionPoint.Elevation;
                default:                            return 0.0;
                }
            }
        
        /// <summary>
        /// Writes a double field with a find-or-append step. Example: the rule has one point and
        /// Elevation is set at index 1, so a new point is appended. A later Station set at index 1
        /// then sees a count of 2 and changes that point rather than adding another.
        /// </summary>
        private static void SetDoubleDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, double value)
            {
            ProfileEntityToProfileEntityAssociatorRule   tupleInRecord = ((ProfileEntityToProfileEntityAssociatorRule) instanceData);

            ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint intersectionPoint;

            if (arrayIndex < tupleInRecord.IntersectionPointCount)
                intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);
            else
                {
                intersectionPoint = new ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint ();
                tupleInRecord.AddIntersectionPoint (intersectionPoint);
                }

            switch (propVal.Property.Name)
                {
                case PROP_IntersectionPoint_Station:       intersectionPoint.Station = value; break;
                case PROP_IntersectionPoint_SkewAngle:           intersectionPoint.SkewAngle = value; break;
                case PROP_IntersectionPoint_Elevation:            intersectionPoint.Elevation = value; break;
                }
            }
        
        /// <summary>
        /// Fills point from the point at arrayIndex. TangentVector is cast to DPoint3d so it can
        /// travel through the shared point type, and unmatched names give DPoint3d.Zero.
        /// </summary>
        private static void GetDPoint3dDelegate (out DPoint3d point, object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            ProfileEntityToProfileEntityAssociatorRule   tupleInRecord = ((ProfileEntityToProfileEntityAssociatorRule)instanceData);

            ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);

            switch (propVal.Property.Name)
                {
                case PROP_IntersectionPoint_IntersectionPoint: point = intersectionPoint.IntersectionPoint; break;
                case PROP_IntersectionPoint_TangentVector:     point = (DPoint3d) intersectionPoint.TangentVector; break;
                default:                                      point = DPoint3d.Zero; break;
                }
            }
        
        /// <summary>
        /// Finds or appends the point exactly as SetDoubleDelegate does. For the tangent it builds
        /// a DVector3d from the incoming components, so (1, 0, 0) is stored as the vector (1, 0,
        /// 0).
        /// </summary>
        private static void SetDPoint3dDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, ref DPoint3d value)
            {
            ProfileEntityToProfileEntityAssociatorRule   tupleInRecord = ((ProfileEntityToProfileEntityAssociatorRule) instanceData);

            ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint intersectionPoint;

            if (arrayIndex < tupleInRecord.IntersectionPointCount)
                intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);
            else
                {
                intersectionPoint = new ProfileEntityToProfileEntityAssociatorRuleIntersectionPoint ();
                tupleInRecord.AddIntersectionPoint (intersectionPoint);
                }

            switch (propVal.Property.Name)
                {
                case PROP_IntersectionPoint_IntersectionPoint: intersectionPoint.IntersectionPoint = value; break;
                case PROP_IntersectionPoint_TangentVector:     intersectionPoint.TangentVector = new DVector3d (value.X, value.Y, value.Z); break;
                }
            }

        /// <summary>
        /// Remains null until Class is first read, after which it holds the single shared class.
        /// </summary>
        private static LightweightClass         m_class;
        }
    }
