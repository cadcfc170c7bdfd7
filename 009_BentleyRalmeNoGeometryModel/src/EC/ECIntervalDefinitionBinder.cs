using System;
using System.Linq;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.GeometryModel.EC
{
    /// <summary>
    /// Binds IntervalDefinition to the lightweight schema class "IntervalDefinition", exposing its
    /// markers as an array property and linking it to a LinearEntity2d through an object holder.
    /// </summary>
    static class ECIntervalDefinitionBinder
    {
        #region Declarations
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class name
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string CLASS_IntervalDefinition = "IntervalDefinition";
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Class property names
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private const string PROP_IntervalDescriptor_Markers = "Markers";
        private const string PROP_IntervalDescriptor_LastModified = "LastModified";
        //////////////////////////////////////////////////////////////////////////////////////
        //
        // Private members
        //
        //////////////////////////////////////////////////////////////////////////////////////
        private static ModelLightweightClass m_class;

        #endregion

        #region Public members

        /// <summary>
        /// Gets the ECClass for the interval definition.
        /// </summary>
        public static ModelLightweightClass Class
        {
            get
            {
                if (null == m_class)
                {
                    // The class is built once, on first access, and cached in m_class; the check
                    // is not locked, so two threads reaching it together could each build one.
                    m_class = ModelLightweightClass.Create(CLASS_IntervalDefinition, ECClassBinder<ECEntityBinder>.Class, IntervalDefinition.Create);

                    // Array elements use the nested marker class, so each element's properties are
                    // read through that class's delegates with arrayIndex selecting the marker.
                    var intervalArray = new CivilLightweightArrayType(ECIntervalMarkerBinder.Class,
                                                GetIntervalArrayCountDelegate,
                                                IntervalArrayIsFixedSizeDelegate,
                                                IntervalArrayRemoveAtDelegate,
                                                IntervalArrayClearDelegate);

                    // Markers is the only property this class declares; LastModified is never
                    // added to the class and is only carried across by CopyContent.
                    m_class.Add(new LightweightProperty(PROP_IntervalDescriptor_Markers, intervalArray, null));

                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);

                    // Only the copy slot is filled; the two null slots leave the other
                    // dirty-checking steps to the framework.
                    m_class.SetDirtyCheckingDelegates(null, CopyContent, null);
                    // Unit conversion rescales marker positions, so a drawing-unit change keeps
                    // markers at the same place along the line.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Converts the intervals.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="conversionInfo">The conversion information.</param>
        /// <returns></returns>
        private static ConversionResult ConvertUnits(Object instanceData, ConvertUnitsInfo conversionInfo)
        {
            // Returning Unmodified for zero markers tells the caller nothing changed, so an empty
            // definition is not marked dirty by a unit change.
            var interval = (IntervalDefinition)instanceData;
            if (interval.IntervalMarkersCount == 0)
                return ConversionResult.NoChange;

            // Each position is multiplied in place; for example, with a scale factor of 0.3048, a
            // marker at 100 moves to 30.48.
            for (int i = 0; i < interval.IntervalMarkersCount; i++)
                interval.GetIntervalMarker(i).Position *= conversionInfo.CoordinateScaleFactor;

            return ConversionResult.Changed;
        }
        #endregion

        #region Private members

        /// <summary>
        /// Gets the interval array count delegate (Count intervals)
        /// </summary>
        private static int GetIntervalArrayCountDelegate(Object instanceData, Object propertyData, int arrayIndex, IECPropertyValue propVal)
        {
            // A failed cast throws here; the null check only covers a null instance, which reports
            // an empty array.
            IntervalDefinition interval = (IntervalDefinition)instanceData;
            if (null != interval)
                return interval.IntervalCount;
            return 0;
        }

        /// <summary>
        /// Interval Array is no fixed size delegate.
        /// </summary>
        /// <param name="unused">Index of the array</param>
        /// <param name="propValue">Property value description.</param>
        /// <returns>Allways returns false</returns>
        private static bool IntervalArrayIsFixedSizeDelegate(Object instanceData, Object propertyData, int unused, IECPropertyValue propValue)
        {
            // The array can grow and shrink, so the framework may add and remove markers.
            return false;
        }

        /// <summary>
        /// Interval array clear delegate. Remove all the intervals defined.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="unused">The unused.</param>
        private static void IntervalArrayClearDelegate(Object instanceData, Object propertyData, int unused, IECPropertyValue propVal)
        {
            // Clearing drops every interval; a null instance is ignored.
            IntervalDefinition interval = (IntervalDefinition)instanceData;
            if (null != interval)
                interval.CleanupIntervals();
        }

        /// <summary>
        /// Interval array remove at delegate.
        /// </summary>
        /// <param name="instanceData">The instance data.</param>
        /// <param name="propertyData">The property data.</param>
        /// <param name="index">The index.</param>
        private static void IntervalArrayRemoveAtDelegate(Object instanceData, Object propertyData, int index, IECPropertyValue propVal)
        {
            // The index is passed through unchecked, so range handling rests with
            // RemoveIntervalAt.
            IntervalDefinition interval = (IntervalDefinition)instanceData;
            if (null != interval)
                interval.RemoveIntervalAt(index);
        }

        /// <summary>
        /// Copies the interval from our object
        /// </summary>
        /// <param name="targetObject">The target object.</param>
        /// <param name="sourceObject">The source object that define the new values for the target object.</param>
        private static void CopyContent(Object targetObject, Object sourceObject)
        {
            // Only LastModified is copied; markers and holders on the target are left as they
            // were.
            double lastModified = ((IntervalDefinition)sourceObject).LastModified;
            ((IntervalDefinition)targetObject).SetLastModified(lastModified);
        }

        #endregion

        #region Relationship

        /// <summary>
        /// Get interval objecthodler delegate
        /// </summary>
        /// <param name="instance">Instance where we want to get the holder.</param>
        /// <param name="relation">The relation used to access to the holder.</param>
        /// <returns>The interval holder associated with the instance</returns>
        private static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            // Only the LinearEntity2d link is held here, and only when walked backward from this
            // definition; any other relationship or direction yields null.
            switch (relation.RelationshipClass.Name)
            {
            case "LinearEntity2d__IntervalDefinition":
                // If this Interval Definition (IntervalDefinition) is the target and the LinearData2d (LinearEntity2d) is the source, return base holder.
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    return ((IntervalDefinition)instance).BaseLinearEntity2dHolder;
                break;
            }

            return null;
        }

        /// <summary>
        /// Set the interval holder.
        /// </summary>
        /// <param name="instance">Target instance</param>
        /// <param name="relation">Used relation.</param>
        /// <param name="holder">The holder define on (Interval instance) mus be set in lineardata instance</param>
        private static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            // Mirrors GetObjectHolder: a holder for any other relationship or direction is
            // silently ignored.
            switch (relation.RelationshipClass.Name)
            {
            case "LinearEntity2d__IntervalDefinition":
                // If this Interval Definition (IntervalDefinition) is the target and the LinearData2d (LinearEntity2d) is the source, set base holder.
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    ((IntervalDefinition)instance).BaseLinearEntity2dHolder = holder;
                break;
            }
        }

        /// <summary>
        /// Store native instance
        /// </summary>
        /// <param name="targetObject">The target object.</param>
        /// <param name="sourceObject">The source object.</param>
        private static void CopyContent(IntervalDefinition targetObject, IntervalDefinition sourceObject)
        {
            // This typed overload is not registered with the class; the object-typed CopyContent
            // above is the one used.
            double lastModified = sourceObject.LastModified;
            targetObject.SetLastModified(lastModified);
        }

        /// <summary>
        /// Converts the intervals.
        /// </summary>
        /// <param name="intervalDescr">The full IntervalDefinition.</param>
        /// <param name="conversionInfo">The conversion information.</param>
        /// <returns></returns>
        private static ConversionResult ConvertUnits(IntervalDefinition intervalDescr, ConvertUnitsInfo conversionInfo)
        {
            // This typed overload is not registered either; it rescales the same marker positions
            // by enumerating Intervals instead of indexing.
            if (intervalDescr.IntervalMarkersCount == 0)
                return ConversionResult.NoChange;

            foreach (var marker in intervalDescr.Intervals)
            {
                marker.Position *= conversionInfo.CoordinateScaleFactor;
            }

            return ConversionResult.Changed;
        }


        #endregion

        #region ECIntervalMarkerBinder
        /// <summary>
        /// Class to define the interval marker binder
        /// </summary>
        internal static class ECIntervalMarkerBinder
        {
            #region Declarations
            //////////////////////////////////////////////////////////////////////////////////////
            //
            // Class name
            //
            //////////////////////////////////////////////////////////////////////////////////////
            private const string CLASS_IntervalMarker = "IntervalMarker";
            //////////////////////////////////////////////////////////////////////////////////////
            //
            // Class property names
            //
            //////////////////////////////////////////////////////////////////////////////////////
            private const string PROP_IntervalMarker_Position = "Position";
            /// <summary>
            /// Type, TagId, Index and ExtensionType all share one Int32 type, so the Int32
            /// delegates tell them apart by property name.
            /// </summary>
            private const string PROP_IntervalMarker_Type= "Type";
            private const string PROP_IntervalMarker_TagId = "TagId";
            private const string PROP_IntervalMarker_Index = "Index";
            private const string PROP_IntervalMarker_ExtensionType = "ExtensionType";
            //////////////////////////////////////////////////////////////////////////////////////
            //
            // Private members
            //
            //////////////////////////////////////////////////////////////////////////////////////
            private static ModelLightweightClass m_class;

            #endregion
            #region Public members

            /// <summary>
            /// Gets the ECClass for the interval marker.
            /// </summary>
            public static ModelLightweightClass Class
            {
                get
                {
                    if (null == m_class)
                    {
                        // The marker class has no base class, and is built once and cached like
                        // the outer class.
                        m_class = ModelLightweightClass.Create(CLASS_IntervalMarker, true, IntervalMarker.Create);
                        var lcDouble = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                        var lcInt32 = new LightweightInt32Type(GetInt32Delegate, SetInt32Delegate);
                        // Position
                        m_class.Add(new LightweightProperty(PROP_IntervalMarker_Position, lcDouble, null));
                        // Type
                        m_class.Add(new LightweightProperty(PROP_IntervalMarker_Type, lcInt32, null));
                        // TagId
                        m_class.Add(new LightweightProperty(PROP_IntervalMarker_TagId, lcInt32, null));
                        // Index
                        m_class.Add(new LightweightProperty(PROP_IntervalMarker_Index, lcInt32, null));
                        // ExtensionType
                        m_class.Add(new LightweightProperty(PROP_IntervalMarker_ExtensionType, lcInt32, null));
                    }
                    return m_class;
                }
            }

            #endregion

            #region Private members

            /// <summary>
            /// Gets the lightweight double property value delegate.
            /// </summary>
            /// <param name="instanceData">The instance data.</param>
            /// <param name="propertyData">The property data.</param>
            /// <param name="arrayIndex">Index of the property array.</param>
            /// <param name="propVal">The property value.</param>
            /// <returns></returns>
            private static double GetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
                // instanceData is the owning IntervalDefinition, not the marker, and arrayIndex
                // picks the marker; any other double property reads as 0.0.
                if (propVal.Property.Name == PROP_IntervalMarker_Position)
                    return ((IntervalDefinition)instanceData).GetIntervalMarker(arrayIndex).Position;

                return 0.0;
            }

            /// <summary>
            /// Sets the lightweight double property value delegate.
            /// </summary>
            /// <param name="instanceData">The instance data.</param>
            /// <param name="propertyData">The property data.</param>
            /// <param name="arrayIndex">Index of the property array.</param>
            /// <param name="propVal">The property value.</param>
            /// <param name="value">The value.</param>
            private static void SetDoubleDelegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, double value)
            {
                // Writes go through the definition's setter by index rather than straight to the
                // marker, so the definition sees every change.
                if (propVal.Property.Name == PROP_IntervalMarker_Position)
                    ((IntervalDefinition)instanceData).SetIntervalMarkerPosition(arrayIndex, value);
            }

            /// <summary>
            /// Gets the lightweight integer 32 bit property value delegate.
            /// </summary>
            /// <param name="instanceData">The instance data.</param>
            /// <param name="propertyData">The property data.</param>
            /// <param name="arrayIndex">Index of the property array.</param>
            /// <param name="propVal">The property value.</param>
            /// <returns></returns>
            private static int GetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal)
            {
                // Each case fetches the marker again; a null marker or an unknown property name
                // reads as 0.
                switch (propVal.Property.Name)
                {
                case PROP_IntervalMarker_Type:
                    IntervalMarker marker = ((IntervalDefinition)instanceData).GetIntervalMarker(arrayIndex);
                    if (null != marker)
                        return (int)marker.MarkerType;
                    break;
                case PROP_IntervalMarker_TagId:
                    marker = ((IntervalDefinition)instanceData).GetIntervalMarker(arrayIndex);
                    if (null != marker)
                        return marker.MarkerTag;
                    break;
                case PROP_IntervalMarker_Index:
                    marker = ((IntervalDefinition)instanceData).GetIntervalMarker(arrayIndex);
                    if (null != marker)
                        return marker.IntervalIndex;
                    break;
                case PROP_IntervalMarker_ExtensionType:
                    marker = ((IntervalDefinition)instanceData).GetIntervalMarker(arrayIndex);
                    if (null != marker)
                        return (int)marker.ExtendType;
                    break;
                }

                return 0;
            }

            /// <summary>
            /// Sets the lightweight integer 32 bit property value delegate.
            /// </summary>
            /// <param name="instanceData">The instance data.</param>
            /// <param name="propertyData">The property data.</param>
            /// <param name="arrayIndex">Index of the property array.</param>
            /// <param name="propVal">The property value.</param>
            /// <param name="value">The value.</param>
            private static void SetInt32Delegate(object instanceData, object propertyData, int arrayIndex, IECPropertyValue propVal, int value)
            {
                switch (propVal.Property.Name)
                {
                // Integers are cast straight to the enums without a range check, so a value
                // outside the enum is stored as given.
                case PROP_IntervalMarker_Type:
                    ((IntervalDefinition)instanceData).SetIntervalMarkerType(arrayIndex, (IntervalDefinition.IntervalMarkerType)value);
                    break;
                case PROP_IntervalMarker_TagId:
                    ((IntervalDefinition)instanceData).SetIntervalMarkerTag(arrayIndex, value);
                    break;
                case PROP_IntervalMarker_Index:
                    ((IntervalDefinition)instanceData).SetIntervalMarkerIntervalIndex(arrayIndex, value);
                    break;
                case PROP_IntervalMarker_ExtensionType:
                    ((IntervalDefinition)instanceData).SetIntervalMarkerIntervalExtensionType(arrayIndex, (ExtendType)value);
                    break;
                }
            }

            #endregion
        }
        #endregion
    }
}
