/*
 * Lazily builds the lightweight EC class for ProfilePointbyIntersectionRule on top of
 * ECBasePnt2dHorizontalRuleBinder.Class. It passes the new class to
 * ECHelpers.SetRuleShouldBePersistedInMasterModel, then registers a CrossProduct boolean and a
 * NearPoint point property. The static accessors cast propertyData back to PropertyIndex and
 * switch on it to reach the matching field of the rule instance.
 */
using System;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Instance;

using ECObjectsv3 = Bentley.ECObjects;

using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Geometry;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.TerrainModel;
using Bentley.RalmeNo.TerrainModel.ImportExport;

using Bentley.GeometryNET;
using Bentley.RalmeNo.GeometryModel;
using Bentley.RalmeNo.Objects.Data;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECProfilePointbyIntersectionRuleBinder
    {
        // --- The lightweight class
        private const string                CLASS_ProfilePointbyIntersectionRule = "ProfilePointbyIntersectionRule";
        /// <summary>
        /// Null until the first read of Class builds it; later reads return this cached instance.
        /// </summary>
        private static ModelLightweightClass m_class;
        public  static ModelLightweightClass Class
            {
            get
                {
                if (null == m_class)
                    {
                    m_class = ModelLightweightClass.Create<ProfilePointbyIntersectionRule> (CLASS_ProfilePointbyIntersectionRule, ECBasePnt2dHorizontalRuleBinder.Class, ProfilePointbyIntersectionRule.Create);
                    // Called on the new class before its properties are added, and only on this
                    // first-time path.
                    ECHelpers.SetRuleShouldBePersistedInMasterModel(m_class);

                    // --- Add the properties

                    // Property_BoolData - boolData
                    {
                    // The boolean accessors read and write CrossProduct on the rule.
                    LightweightBooleanType lightweightType = new LightweightBooleanType (GetBooleanDelegate, SetBooleanDelegate);
                    LightweightProperty lwProperty     = new LightweightProperty (PROP_ProfilePointbyIntersectionRule_CrossProduct, lightweightType, (int)PropertyIndex.CrossProduct);
                    m_class.Add (lwProperty);
                    }



                    // DPoint3d
                    {
                    // The point accessors copy NearPoint in and out coordinate by coordinate.
                    LightweightDPoint3dType  lightweightType = new LightweightDPoint3dType  (GetDPoint3dDelegate, SetDPoint3dDelegate);
                    LightweightProperty      lwProperty     = new LightweightProperty (PROP_ProfilePointbyIntersectionRule_NearPoint, lightweightType, (int)PropertyIndex.CrossProduct);
                    m_class.Add (lwProperty);
                    }
                    }

                return m_class;
                }
        }



        private const string PROP_ProfilePointbyIntersectionRule_CrossProduct = "CrossProduct";
        private const string PROP_ProfilePointbyIntersectionRule_NearPoint = "NearPoint";
        private enum PropertyIndex
                {
                CrossProduct                = 0,
                NearPoint                   = 0,
                };

        /// <summary>
        /// instanceData must be a ProfilePointbyIntersectionRule; for other objects the as-cast
        /// yields null and the read throws.
        /// </summary>
        private static Boolean GetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.CrossProduct: return (instanceData as ProfilePointbyIntersectionRule).CrossProduct;
            }

            // Any index without a case reads as false.
            return false;
        }

        private static void   SetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Boolean value)
        {
            // Unmatched indices leave CrossProduct unchanged.
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.CrossProduct: (instanceData as ProfilePointbyIntersectionRule).CrossProduct = value;  break;
            }
        }

        // --- Point accessors
        private static void GetDPoint3dDelegate(out DPoint3d point, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            // The out point starts at the origin, so an index that matches no case returns (0, 0,
            // 0).
            point = new DPoint3d(0, 0, 0);
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.NearPoint:
                {
                    // Rebuilds the point from the stored NearPoint's X, Y and Z.
                    DPoint3d pt = (instanceData as ProfilePointbyIntersectionRule).NearPoint;
                    point = new DPoint3d (pt.X, pt.Y, pt.Z);
                    break;
                }
            }
        }

        private static void SetDPoint3dDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, ref DPoint3d  value)
        {
            switch((PropertyIndex)propertyData)
            {
                case PropertyIndex.NearPoint:
                {
                    // The ref argument is only read; its coordinates go into a new point, which is
                    // assigned to NearPoint.
                    DPoint3d pt = new DPoint3d (value.X, value.Y, value.Z);
                    (instanceData as ProfilePointbyIntersectionRule).NearPoint = pt;
                    break;
                }
            }
        }
    }
}
