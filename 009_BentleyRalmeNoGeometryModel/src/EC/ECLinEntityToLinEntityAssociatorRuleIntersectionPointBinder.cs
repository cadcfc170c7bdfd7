/*
 * Exposes each intersection point held by a LinEntityToLinEntityAssociatorRule to the EC framework
 * as a lightweight class with five properties: Station, SkewAngle and Elevation as doubles, and
 * IntersectionPoint and TangentVector as 3D points. The Class getter builds this class once and
 * wires a shared double type and a shared point type to the four static delegates. The framework
 * passes the rule itself as instance data, and arrayIndex picks the intersection point. Each
 * delegate then chooses the field by property name. The setters add a new point to the rule when
 * arrayIndex is at or past the current count.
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
    /// Provides a reflection of the LinEntityToLinEntityAssociatorRuleIntersectionPoint object type that is used by the EC File framework.
    /// </summary>
    public sealed class ECLinEntityToLinEntityAssociatorRuleIntersectionPointBinder
        {
        //Class Reflection for LinEntityToLinEntityAssociatorRuleIntersectionPoint
        private const string     CLASS_IntersectionPoint = "LinEntityToLinEntityAssociatorRuleIntersectionPoint";
        /// <summary>
        /// These names also serve as dispatch keys, since every delegate switches on
        /// propVal.Property.Name. A name that matches no case makes a get return its default and a
        /// set do nothing.
        /// </summary>
        private const string     PROP_IntersectionPoint_Station = "LinEntityToLinEntityAssociatorRuleIntersectionPoint_Station"; //Don't localize
        private const string     PROP_IntersectionPoint_SkewAngle = "LinEntityToLinEntityAssociatorRuleIntersectionPoint_SkewAngle"; //Don't localize
        private const string     PROP_IntersectionPoint_Elevation = "LinEntityToLinEntityAssociatorRuleIntersectionPoint_Elevation"; //Don't localize
        private const string     PROP_IntersectionPoint_IntersectionPoint = "LinEntityToLinEntityAssociatorRuleIntersectionPoint_IntersectionPoint"; //Don't localize
        private const string     PROP_IntersectionPoint_TangentVector = "LinEntityToLinEntityAssociatorRuleIntersectionPoint_TangentVector"; //Don't localize

        ///<summary>
        ///RTTI lightweight class describing the LinEntityToLinEntityAssociatorRuleIntersectionPoint.
        ///</summary>
        public static LightweightClass Class
            {
            get
                {
                // The class and its five properties are built only on the first read, and each
                // later read returns that same instance.
                if (m_class == null)
                    {
                    m_class = new LightweightClass (CLASS_IntersectionPoint, true);

                    // The three double properties share one type and the two point properties
                    // share another, so the type alone cannot tell a getter which field is wanted.
                    LightweightDoubleType    doubleType   = new LightweightDoubleType (GetDoubleDelegate, SetDoubleDelegate);
                    LightweightDPoint3dType  dPoint3dType = new LightweightDPoint3dType (GetDPoint3dDelegate, SetDPoint3dDelegate);

                    // Every property is registered with property data 0, and no delegate reads
                    // propertyData, so the property name is the only thing that tells them apart.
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
        /// Reads one double field from the intersection point at arrayIndex of the rule. Any name
        /// other than the three double properties gives 0.0.
        /// </summary>
        private static double GetDoubleDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            LinEntityToLinEntityAssociatorRule   tupleInRecord = ((LinEntityToLinEntityAssociatorRule)instanceData);

            LinEntityToLinEntityAssociatorRuleIntersectionPoint intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);

            switch (propVal.Property.Name)
                {
                case PROP_IntersectionPoint_Station:       return intersectionPoint.Station;
                case PROP_IntersectionPoint_SkewAngle:           return intersectionPoint.SkewAngle;
                case PROP_IntersectionPoint_Elevation:            return intersectionPoint.Elevation;
                default:                            return 0.0;
                }
            }
        
        /// <summary>
        /// Writes one double field, using the point at arrayIndex if one exists and otherwise
        /// appending a new one. Example: the rule holds two points and Station is set at index 2,
        /// so a third point is added. A following SkewAngle set at index 2 then sees a count of 3
        /// and updates that point instead of adding a fourth.
        /// </summary>
        private static void SetDoubleDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, double value)
            {
            LinEntityToLinEntityAssociatorRule   tupleInRecord = ((LinEntityToLinEntityAssociatorRule) instanceData);

            LinEntityToLinEntityAssociatorRuleIntersectionPoint intersectionPoint;

            if (arrayIndex < tupleInRecord.IntersectionPointCount)
                intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);
            else
                {
                intersectionPoint = new LinEntityToLinEntityAssociatorRuleIntersectionPoint ();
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
        /// The tangent vector is cast to DPoint3d so both point properties can share one point
        /// type. Any other name yields DPoint3d.Zero.
        /// </summary>
        private static void GetDPoint3dDelegate (out DPoint3d point, object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
            LinEntityToLinEntityAssociatorRule   tupleInRecord = ((LinEntityToLinEntityAssociatorRule)instanceData);

            LinEntityToLinEntityAssociatorRuleIntersectionPoint intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);

            switch (propVal.Property.Name)
                {
                case PROP_IntersectionPoint_IntersectionPoint: point = intersectionPoint.IntersectionPoint; break;
                case PROP_IntersectionPoint_TangentVector:     point = (DPoint3d) intersectionPoint.TangentVector; break;
                default:                                      point = DPoint3d.Zero; break;
                }
            }
        
        /// <summary>
        /// Uses the same find-or-append rule as SetDoubleDelegate. The tangent is rebuilt as a
        /// DVector3d from the incoming X, Y and Z, so (0, 1, 0) becomes the vector (0, 1, 0).
        /// </summary>
        private static void SetDPoint3dDelegate (object instanceData, object propertyData, Int32 arrayIndex, IECPropertyValue propVal, ref DPoint3d value)
            {
            LinEntityToLinEntityAssociatorRule   tupleInRecord = ((LinEntityToLinEntityAssociatorRule) instanceData);

            LinEntityToLinEntityAssociatorRuleIntersectionPoint intersectionPoint;

            if (arrayIndex < tupleInRecord.IntersectionPointCount)
                intersectionPoint = tupleInRecord.GetIntersectionPoint (arrayIndex);
            else
                {
                intersectionPoint = new LinEntityToLinEntityAssociatorRuleIntersectionPoint ();
                tupleInRecord.AddIntersectionPoint (intersectionPoint);
                }

            switch (propVal.Property.Name)
                {
                case PROP_IntersectionPoint_IntersectionPoint: intersectionPoint.IntersectionPoint = value; break;
                case PROP_IntersectionPoint_TangentVector:     intersectionPoint.TangentVector = new DVector3d (value.X, value.Y, value.Z); break;
                }
            }

        /// <summary>
        /// Stays null until the first Class read, then holds the class shared by all later reads.
        /// </summary>
        private static LightweightClass         m_class;
        }
    }
