/*
 * Describes PolygonRule to the lightweight EC layer. On first read, Class builds a class with a
 * Vertices array and a GenerateClosedArea boolean, and wires each to static delegates that act on
 * the PolygonRule passed in as instance data. The nested ECVertexDefinitionBinder builds the class
 * for one array element. Its delegates also receive the owning PolygonRule and use arrayIndex to
 * reach a single PolygonVertexDefinition. Element delegates pick a field by property name, because
 * every element property is registered with 0 as property data. The rule's boolean is instead
 * identified by the PropertyIndex value it was registered with.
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
    public class ECPolygonRuleBinder
    {
        #region FIELDS
        private const String CLASS_PolygonRule = "PolygonRule";
        private const String PROP_PolygonRuleVertices = "Vertices";
        private const String PROP_GenerateClosedArea = "GenerateClosedArea";


        static private ModelLightweightClass m_class;

        /// <summary>
        /// Used as property data for GenerateClosedArea. The boolean delegates cast the stored
        /// property data back to this enum to recognise that property.
        /// </summary>
        private enum PropertyIndex
        {
            GenerateClosedArea = 6
        }

        #endregion FIELDS
        #region PROPERTIES

        public static ModelLightweightClass Class
        {
            get
            {
                // The class is created and both properties are added before m_class is returned,
                // so callers always see the complete class.
                if( null == m_class )
                {
                    m_class = ModelLightweightClass.Create(CLASS_PolygonRule, ECBaseLinElemHorizontalRuleBinder.Class, PolygonRule.Create);
                    // Each element of Vertices is described by ECVertexDefinitionBinder.Class. The
                    // four delegates are passed in this order: count, fixed-size, remove-at,
                    // clear.
                    LightweightArrayType intervalArray = new CivilLightweightArrayType(ECPolygonRuleBinder.ECVertexDefinitionBinder.Class, GetIntervalArrayCountDelegate, IntervalArrayIsFixedSizeDelegate, IntervalArrayRemoveAtDelegate, IntervalArrayClearDelegate);
                    m_class.Add( new LightweightProperty( PROP_PolygonRuleVertices, intervalArray, 0 ));

                    LightweightBooleanType genClosedAreaType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    // The enum is boxed here as property data and unboxed by the casts in
                    // GetBooleanDelegate and SetBooleanDelegate.
                    m_class.Add(new LightweightProperty(PROP_GenerateClosedArea, genClosedAreaType, PropertyIndex.GenerateClosedArea));
                }

                return m_class;
            }
        }

        /// <summary>
        /// Returns 0 when instance data is null or not a PolygonRule, so such an instance shows an
        /// empty Vertices array.
        /// </summary>
        static private Int32 GetIntervalArrayCountDelegate(object instanceData, object propertyData, Int32 arrayIndex,
            IECPropertyValue propVal)
        {
            PolygonRule polygonRule = instanceData as PolygonRule;
            return polygonRule != null ? polygonRule.VerticesCount : 0;
        }

        /// <summary>
        /// Always false. The array therefore reports a variable length, and elements can be removed
        /// or cleared through the delegates below.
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
            PolygonRule polygonRule = instanceData as PolygonRule;
            if( null != polygonRule)
                polygonRule.CleanupVertices();
        }

        /// <summary>
        /// The index goes straight to RemoveVertexAt with no range check here.
        /// </summary>
        static private void IntervalArrayRemoveAtDelegate(object instanceData, object propertyData, Int32 index, IECPropertyValue propVal)
        {
            PolygonRule polyRule = instanceData as PolygonRule;
            if( null != polyRule )
                polyRule.RemoveVertexAt(index);
        }

        /// <summary>
        /// Returns the rule's flag only for PropertyIndex.GenerateClosedArea; any other property
        /// data yields false.
        /// </summary>
        static private Boolean GetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.GenerateClosedArea)
                return (instanceData as PolygonRule).GenerateClosedArea;
            return false;
        }

        static private void SetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Boolean value)
        {
            if ((PropertyIndex)propertyData == PropertyIndex.GenerateClosedArea)
                (instanceData as PolygonRule).GenerateClosedArea = value;
        }

        #endregion PROPERTIES

        #region ECVertexDefinitionBinder

        /// <summary>
        /// Describes one element of Vertices. Its delegates get the owning PolygonRule as instance
        /// data and the element position as arrayIndex, and route both to the rule's per-vertex
        /// getters and setters.
        /// </summary>
        internal class ECVertexDefinitionBinder
        {

         #region FIELDS

            private const String CLASS_VertexDefinition = "VertexDefinition";
            private const String PROP_VertexDefinition_Coordinates = "Coordinates";
            private const String PROP_VertexDefinition_Radius = "Radius";
            private const String PROP_VertexDefinition_Tag = "Tag";
            private const String PROP_VertexDefinition_RuledPoint = "RuledPoint";
            private const String PROP_VertexDefinition_RuledRadius = "RuledRadius";


            static private ModelLightweightClass m_class;
        #endregion FIELDS
        #region PROPERTIES

            public static ModelLightweightClass Class
            {
                get
                {
                    if( null == m_class )
                    {
                        // RuledPoint and RuledRadius share one boolean type, so its delegates must
                        // branch on the property name.
                        m_class = ModelLightweightClass.Create(CLASS_VertexDefinition, true, PolygonVertexDefinition.Create);
                        LightweightDoubleType radiusType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                        LightweightInt32Type tagType = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                        LightweightDPoint3dType coordType = new LightweightDPoint3dType(GetDPoint3dDelegate, SetDPoint3dDelegate);
                        LightweightBooleanType ruledType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);

                        // Every element property uses 0 as property data; only
                        // propVal.Property.Name tells them apart.
                        m_class.Add( new LightweightProperty( PROP_VertexDefinition_Radius, radiusType, 0 ) );
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_Coordinates, coordType, 0) );
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_Tag, tagType, 0));
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_RuledPoint, ruledType, 0));
                        m_class.Add(new LightweightProperty(PROP_VertexDefinition_RuledRadius, ruledType, 0));
                    }

                    return m_class;
                }
            }

            /// <summary>
            /// For Radius, returns the radius of the vertex at arrayIndex; any other name yields
            /// 0.0.
            /// </summary>
            static private Double GetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
                Double radius = 0.0;

                if (propVal.Property.Name == PROP_VertexDefinition_Radius)
                    radius = (instanceData as PolygonRule).GetVertexDefinition(arrayIndex).Radius;

                return radius;
            }

            static private void SetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Double value)
            {
                if (propVal.Property.Name == PROP_VertexDefinition_Radius)
                    (instanceData as PolygonRule).SetVertexDefinitionRadius(arrayIndex, value);
            }

            /// <summary>
            /// RuledPoint and RuledRadius each read the matching flag of the vertex at arrayIndex.
            /// Any other name returns false.
            /// </summary>
            static private Boolean GetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
                Boolean ruled = false;

                switch (propVal.Property.Name)
                {
                    case PROP_VertexDefinition_RuledPoint:
                        ruled = (instanceData as PolygonRule).GetVertexDefinition(arrayIndex).RuledPoint;
                        break;

                    case PROP_VertexDefinition_RuledRadius:
                        ruled = (instanceData as PolygonRule).GetVertexDefinition(arrayIndex).RuledRadius;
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
                        (instanceData as PolygonRule).SetVertexDefinitionRuledPoint(arrayIndex, value);
                        break;

                    case PROP_VertexDefinition_RuledRadius:
                        (instanceData as PolygonRule).SetVertexDefinitionRuledRadius(arrayIndex, value);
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
                    PolygonVertexDefinition vertexDef = (instanceData as PolygonRule).GetVertexDefinition(arrayIndex);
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
                    (instanceData as PolygonRule).SetVertexDefinitionCoordinates(arrayIndex, value);
            }

            /// <summary>
            /// A null vertex or any other name gives 0. Tag is cast to Int32, so with a UInt32 tag,
            /// 4294967295 reads as -1 in an unchecked context.
            /// </summary>
            static private Int32 GetInt32Delegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
            {
                switch(propVal.Property.Name)
                {
                    case PROP_VertexDefinition_Tag:
                        {
                            var pi = (instanceData as PolygonRule).GetVertexDefinition(arrayIndex);
                            return pi != null ? (Int32)pi.Tag : 0;
                        }
                }

                return 0;
            }

            /// <summary>
            /// The Int32 is cast to UInt32, so writing -1 stores 4294967295 when unchecked. This
            /// mirrors the getter, keeping the bits on a round trip.
            /// </summary>
            static private void SetInt32Delegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
            {
                switch (propVal.Property.Name)
                {
                    case PROP_VertexDefinition_Tag:
                        (instanceData as PolygonRule).SetVertexDefinitionTag(arrayIndex, (UInt32)value);
                        break;

                }
            }

        #endregion PROPERTIES
        }

        #endregion ECVertexDefinitionBinder
    }
}
