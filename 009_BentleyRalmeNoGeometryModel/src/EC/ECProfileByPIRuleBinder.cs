/*
 * Describes ProfileByPIRule to the lightweight EC layer. On first read, Class builds a class whose
 * only added property is a Vertices array. That array's count, fixed-size, remove-at and clear
 * delegates act on the ProfileByPIRule given as instance data. The nested ECPIDefinitionBinder
 * builds the element class, ProfileVertexDefinition. Its delegates also receive the owning rule
 * and use arrayIndex to reach one PIDefinition. They choose a field by property name, because
 * every element property is registered with 0 as property data.
 */
using System;
using Bentley.Collections;
using Bentley.ECObjects;
using Bentley.ECObjects.Exceptions;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.DgnPlatformNET;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.ModelHelpers;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    public class ECProfileByPIRuleBinder
    {
        #region FIELDS
        private const String CLASS_ProfileByPIRule = "ProfileByPIRule";
        private const String PROP_ProfileByPIRuleVertices = "Vertices";

        static private ModelLightweightClass m_class;

        #endregion FIELDS
        #region PROPERTIES

        public static ModelLightweightClass Class
        {
            get
            {
                if( null == m_class )
                {
                    // Reading ECProfileEntityRuleWithContextBinder.Class here runs that binder's
                    // getter first. The result is cached in m_class only after Vertices has been
                    // added.
                    m_class = ModelLightweightClass.Create(CLASS_ProfileByPIRule, ECProfileEntityRuleWithContextBinder.Class, ProfileByPIRule.Create);
                    // Each element of Vertices is described by ECPIDefinitionBinder.Class. The
                    // four delegates are passed in this order: count, fixed-size, remove-at,
                    // clear.
                    LightweightArrayType intervalArray = new CivilLightweightArrayType(ECProfileByPIRuleBinder.ECPIDefinitionBinder.Class, GetIntervalArrayCountDelegate, IntervalArrayIsFixedSizeDelegate, IntervalArrayRemoveAtDelegate, IntervalArrayClearDelegate);
                    m_class.Add( new LightweightProperty( PROP_ProfileByPIRuleVertices, intervalArray, 0 ));
                }

                return m_class;
            }
        }

        /// <summary>
        /// Returns 0 when instance data is null or not a ProfileByPIRule, so such an instance shows
        /// an empty array.
        /// </summary>
        static private Int32 GetIntervalArrayCountDelegate(object instanceData, object propertyData, Int32 arrayIndex,
            IECPropertyValue propVal)
        {
            ProfileByPIRule profileByPIRule = instanceData as ProfileByPIRule;
            return profileByPIRule != null ? profileByPIRule.VerticesCount : 0;
        }

        /// <summary>
        /// Always false. The array reports a variable length, so elements can be removed or cleared
        /// through the two delegates below.
        /// </summary>
        static private Boolean IntervalArrayIsFixedSizeDelegate(object instanceData, object propertyData, Int32 unused,
            IECPropertyValue propValue)
        {
            return false;
        }

        /// <summary>
        /// Empties the array through CleanupVertices. Any other instance data is ignored.
        /// </summary>
        static private void IntervalArrayClearDelegate(object instanceData, object propertyData, Int32 unused, IECPropertyValue propVal)
        {
            ProfileByPIRule profileByPIRule = instanceData as ProfileByPIRule;
            if( null != profileByPIRule)
                profileByPIRule.CleanupVertices();
        }

        /// <summary>
        /// The index is forwarded unchanged to RemoveVertexAt, with no range check here.
        /// </summary>
        static private void IntervalArrayRemoveAtDelegate(object instanceData, object propertyData, Int32 index, IECPropertyValue propVal)
        {
            ProfileByPIRule profileByPIRule = instanceData as ProfileByPIRule;
            if( null != profileByPIRule )
                profileByPIRule.RemoveVertexAt(index);
        }

        #endregion PROPERTIES
        #region ECPIDefinitionBinder

        /// <summary>
        /// Describes one element of Vertices. Its delegates get the owning ProfileByPIRule as
        /// instance data and the element position as arrayIndex, and route both to the rule's
        /// per-vertex getters and setters.
        /// </summary>
        internal class ECPIDefinitionBinder
        {

         #region FIELDS

            private const String CLASS_ProfileVertexDefinition = "ProfileVertexDefinition";
            private const String PROP_VertexDefinition_Coordinates = "Coordinates";
            private const String PROP_VertexDefinition_ConstructionErrorType = "ConstructionErrorType";
            private const String PROP_VertexDefinition_VCParameter = "VCParameter";
            private const String PROP_VertexDefinition_Tag = "Tag";
            private const String PROP_VertexDefinition_RuledPoint = "RuledPoint";
            private const String PROP_VertexDefinition_RuledVCParameter = "RuledVCParameter";


            static private ModelLightweightClass m_class;
        #endregion FIELDS
        #region PROPERTIES

            public static ModelLightweightClass Class
            {
                get
                {
                    if( null == m_class )
                    {
                        // The double type named radiusType carries VCParameter. The single Int32
                        // type serves both Tag and ConstructionErrorType, and the single boolean
                        // type serves both ruled flags. Because of this sharing, each delegate
                        // must branch on the property name.
                        m_class = ModelLightweightClass.Create(CLASS_ProfileVertexDefinition, true, PIDefinition.Create);
                        LightweightDoubleType radiusType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                        LightweightInt32Type tagType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                        LightweightDPoint3dType coordType = new LightweightDPoint3dType(GetDPoint3dDelegate, SetDPoint3dDelegate);
                        LightweightBooleanType ruledType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);

                        // All six element properties use 0 as property data; only
                        // propVal.Property.Name tells them apart.
                        m_class.Add( new LightweightProperty( PROP_VertexDefinition_VCParameter, radiusType, 0 ) );
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_Coordinates, coordType, 0) );
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_Tag, tagType, 0));
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_ConstructionErrorType, tagType, 0));
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_RuledPoint, ruledType, 0));
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_RuledVCParameter, ruledType, 0));
                    }

                    return m_class;
                }
            }

            /// <summary>
            /// For VCParameter, returns VerticalCurveParameter of the vertex at arrayIndex; any
            /// other name yields 0.0.
            /// </summary>
            static private Double GetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
                Double vcParameter0 = 0.0;

                if (propVal.Property.Name == PROP_VertexDefinition_VCParameter)
                    vcParameter0 = (instanceData as ProfileByPIRule).GetVertexDefinition(arrayIndex).VerticalCurveParameter;

                return vcParameter0;
            }

            /// <summary>
            /// Writes the value through SetVertexDefinitionVCParameter; other names are ignored.
            /// </summary>
            static private void SetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Double value)
            {
                if (propVal.Property.Name == PROP_VertexDefinition_VCParameter)
                    (instanceData as ProfileByPIRule).SetVertexDefinitionVCParameter(arrayIndex, value);
            }

            /// <summary>
            /// RuledPoint and RuledVCParameter each read the matching flag of the vertex at
            /// arrayIndex. Any other name returns false.
            /// </summary>
            static private Boolean GetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
                Boolean ruled = false;

                switch (propVal.Property.Name)
                {
                    case PROP_VertexDefinition_RuledPoint:
                        ruled = (instanceData as ProfileByPIRule).GetVertexDefinition(arrayIndex).RuledPoint;
                        break;

                    case PROP_VertexDefinition_RuledVCParameter:
                        ruled = (instanceData as ProfileByPIRule).GetVertexDefinition(arrayIndex).RuledVCParameter;
                        break;
                }

                return ruled;
            }

            /// <summary>
            /// The property name selects which rule setter receives the flag; other names change
            /// nothing.
            /// </summary>
            static private void SetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Boolean value)
            {
                switch (propVal.Property.Name)
                {
                    case PROP_VertexDefinition_RuledPoint:
                        (instanceData as ProfileByPIRule).SetVertexDefinitionRuledPoint(arrayIndex, value);
                        break;

                    case PROP_VertexDefinition_RuledVCParameter:
                        (instanceData as ProfileByPIRule).SetVertexDefinitionRuledVCParameter(arrayIndex, value);
                        break;
                }
            }

            /// <summary>
            /// The out point starts at the origin, so any name other than Coordinates yields (0, 0,
            /// 0).
            /// </summary>
            static private void GetDPoint3dDelegate(out DPoint3d point, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
                point = new DPoint3d(0.0, 0.0, 0.0);

                if( propVal.Property.Name == PROP_VertexDefinition_Coordinates)
                {
                    PIDefinition vertexDef = (instanceData as ProfileByPIRule).GetVertexDefinition(arrayIndex);
                    point = vertexDef.Coordinates;
                }
            }

            /// <summary>
            /// Only the point's value is handed to SetVertexDefinitionCoordinates; other names are
            /// ignored.
            /// </summary>
            static private void SetDPoint3dDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, ref DPoint3d value)
            {
                if (propVal.Property.Name == PROP_VertexDefinition_Coordinates)
                    (instanceData as ProfileByPIRule).SetVertexDefinitionCoordinates(arrayIndex, value);
            }

            /// <summary>
            /// Both cases look up the vertex at arrayIndex and return 0 if it is null.
            /// ConstructionErrorType is returned as the integer value of its enum, and Tag is cast
            /// to Int32, so with a UInt32 tag, 4294967295 reads as -1 in an unchecked context.
            /// </summary>
            static private Int32 GetInt32Delegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
                switch (propVal.Property.Name)
                {
                    case PROP_VertexDefinition_Tag:
                        {
                            var pi = (instanceData as ProfileByPIRule).GetVertexDefinition(arrayIndex);
                            return pi != null ? (Int32)pi.Tag : 0;
                        }
                    case PROP_VertexDefinition_ConstructionErrorType:
                        {
                            var pi = (instanceData as ProfileByPIRule).GetVertexDefinition(arrayIndex);
                            return pi != null ? (Int32)pi.ConstructionErrorType : 0;
                        }
                }

                return 0;
            }

            /// <summary>
            /// Tag is cast to UInt32, so writing -1 stores 4294967295 when unchecked.
            /// ConstructionErrorType is cast straight to ProfileByPIVetextEvaluationStatus. Any
            /// other name changes nothing.
            /// </summary>
            static private void SetInt32Delegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
            {
                switch (propVal.Property.Name)
                {
                    case PROP_VertexDefinition_Tag:
                        (instanceData as ProfileByPIRule).SetVertexDefinitionTag(arrayIndex, (UInt32)value);
                        break;
                    case PROP_VertexDefinition_ConstructionErrorType:
                        (instanceData as ProfileByPIRule).SetVertexDefinitionConstructionErrorType(arrayIndex, (ProfileByPIVetextEvaluationStatus)value);
                        break;

                }
            }

        #endregion PROPERTIES
        }


        #endregion ECPIDefinitionBinder


        private enum PropertyIndex
        {
            GenerateClosedArea = 6
        }



    }

}
