/*
 * Exposes CantStationPoint objects to the EC layer as lightweight instances, with properties read
 * and written straight on the .NET object. The Class property builds one shared
 * ModelLightweightClass on first access and registers eleven properties, each tagged with a
 * PropertyIndex value and bound to one typed delegate pair: double, int, boolean or option. When
 * the EC layer reads or writes a property, it hands the object and that tag to the delegate, which
 * casts the object and switches on the tag to reach the matching CantStationPoint member. A
 * separate pair of holder delegates links a point to its parent CantEntity and to its
 * ConstrainedPoint, chosen by relationship class name and direction.
 */
using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.EC;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.GeometryModel.EC;

namespace Bentley.RalmeNo.GeometryModel.Rail.EC
{
    /// <summary>
    /// Provides binding of API .NET objects to our EC instances. Each one references an EC instance in the WF-C# EC Schema file. The instance is brought into memory as an EC on-demand. 
    /// </summary>
    public class ECCantStationPointBinder
    {
        //The key for this class in our cached lookup tables is the name of the API class from the Lightweight Binder factory
        private static ModelLightweightClass m_class;

        /// <summary>
        /// Static ClassName  
        /// </summary>
        private const string CLASS_CantStationPoint = "CantStationPoint";
        
        /// <summary>
        /// Instance Property: CantStationPoint::Station
        /// </summary>
        private const string PROP_CantStationPoint_Station = "CantStationPoint_Station";

        /// <summary>
        /// Instance Property: CantStationPoint::Cant
        /// </summary>
        private const string PROP_CantStationPoint_Cant = "CantStationPoint_Cant";

        /// <summary>
        /// Instance Property: CantStationPoint::Radius
        /// </summary>
        private const string PROP_CantStationPoint_Radius = "CantStationPoint_Radius";

        /// <summary>
        /// Instance Property: CantStationPoint::TransitionType
        /// </summary>
        private const string PROP_CantStationPoint_TransitionType = "CantStationPoint_TransitionType";

        /// <summary>
        /// Instance Property: CantStationPoint::CurvatureType
        /// </summary>
        private const string PROP_CantStationPoint_CurvatureType = "CantStationPoint_CurvatureType";

        /// <summary>
        /// Instance Property: CantStationPoint::Adverse
        /// </summary>
        private const string PROP_CantStationPoint_Adverse = "CantStationPoint_Adverse";

        /// <summary>
        /// Instance Property: CantStationPoint::Scissors
        /// </summary>
        private const string PROP_CantStationPoint_Scissors = "CantStationPoint_Scissors";

        /// <summary>
        /// Instance Property: CantStationPoint::Fixed
        /// </summary>
        private const string PROP_CantStationPoint_Fixed = "CantStationPoint_Fixed";

        /// <summary>
        /// Instance Property: CantStationPoint::DesignSpeed
        /// </summary>
        private const string PROP_CantStationPoint_DesignSpeed = "CantStationPoint_DesignSpeed";

        /// <summary>
        /// Instance Property: CantStationPoint::SubComponentParameter
        /// </summary>
        private const string PROP_CantStationPoint_SubComponentParameter = "CantStationPoint_SubComponentParameter";

        /// <summary>
        /// Instance Property: CantStationPoint::SubComponentIndex
        /// </summary>
        private const string PROP_CantStationPoint_SubComponentIndex = "CantStationPoint_SubComponentIndex";

        /// <summary>
        /// The Enumerated PropertyIndices we use for quick access
        /// </summary>
        private enum PropertyIndex
        {
            /// <summary>
            /// CantStationPoint::Station
            /// </summary>
            Station = 0,

            /// <summary>
            /// CantStationPoint::Cant
            /// </summary>
            Cant = 1,

            /// <summary>
            /// CantStationPoint::Radius
            /// </summary>
            Radius = 2,

            /// <summary>
            /// CantStationPoint::TransitionType
            /// </summary>
            TransitionType = 3,

            /// <summary>
            /// CantStationPoint::CurvatureType
            /// </summary>
            CurvatureType = 4,

            /// <summary>
            /// CantStationPoint::Adverse
            /// </summary>
            Adverse = 5,

            /// <summary>
            /// CantStationPoint::Scissors
            /// </summary>
            Scissors = 6,

            /// <summary>
            /// CantStationPoint::Fixed
            /// </summary>
            Fixed = 7,

            /// <summary>
            /// CantStationPoint::DesignSpeed
            /// </summary>
            DesignSpeed = 8,

            /// <summary>
            /// CantStationPoint::SubComponentParameter
            /// </summary>
            SubComponentParameter = 9,

            /// <summary>
            /// CantStationPoint::SubComponentIndex
            /// </summary>
            SubComponentIndex = 10
        };

        /// <summary>
        /// Suppress default constructor for noninstantiability
        /// </summary>
        private ECCantStationPointBinder() { }

        #region ECClass definition

        /// <summary>
        /// Create the lightweight class if needed and return it.
        /// </summary>
        public static ModelLightweightClass Class
        {
            // The class and all of its properties are built together on the first read, so every
            // caller shares one m_class with the full property set.
            get
            {
                // Once m_class is set, later reads skip the block and return the cached class
                // unchanged.
                if (m_class == null)
                {

                    // The new class takes ECEntityBinder's class as its base, and
                    // CantStationPoint.Create is the factory it uses to make new point objects.
                    m_class = ModelLightweightClass.Create<CantStationPoint>(CLASS_CantStationPoint, ECClassBinder<ECEntityBinder>.Class, CantStationPoint.Create);

                    // One double type serves all five double properties; the PropertyIndex passed
                    // as property data is what lets the single delegate pair tell Station, Cant,
                    // Radius, DesignSpeed and SubComponentParameter apart.
                    var doubleType = new LightweightDoubleType(GetDoubleDelegate, SetDoubleDelegate);
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_Station, doubleType, PropertyIndex.Station));
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_Cant, doubleType, PropertyIndex.Cant));

                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_Radius, doubleType, PropertyIndex.Radius));

                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_DesignSpeed, doubleType, PropertyIndex.DesignSpeed));
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_SubComponentParameter, doubleType, PropertyIndex.SubComponentParameter));

                    // TransitionType and CurvatureType share one option type; their values move as
                    // OptionEntryHandle objects, not as raw numbers.
                    var optionType = new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_TransitionType, optionType, PropertyIndex.TransitionType));
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_CurvatureType, optionType, PropertyIndex.CurvatureType));

                    // Adverse, Scissors and Fixed share one boolean type, told apart by their
                    // index in the same way.
                    var booleanType = new LightweightBooleanType(GetBooleanDelegate, SetBooleanDelegate);
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_Adverse, booleanType, PropertyIndex.Adverse));
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_Scissors, booleanType, PropertyIndex.Scissors));
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_Fixed, booleanType, PropertyIndex.Fixed));

                    // SubComponentIndex is the only Int32 property, but it still goes through the
                    // shared index switch in the int delegates.
                    var intType = new LightweightInt32Type(GetIntDelegate, SetIntDelegate);
                    m_class.Add(new LightweightProperty(PROP_CantStationPoint_SubComponentIndex, intType, PropertyIndex.SubComponentIndex));
                    // The setter is passed first and the getter second, which is the reverse of
                    // how the two holder methods appear below.
                    m_class.SetObjectHolderDelegates(SetObjectHolder, GetObjectHolder);
                }
                return m_class;
            }
        }

        /// <summary>
        /// Reads one double property for the EC layer; instanceData is the CantStationPoint, and
        /// arrayIndex and propVal are not used.
        /// </summary>
        private static double GetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            // Any index without a case here returns 0, so a non-double index yields 0 rather than
            // an error.
            double ret = 0;
            // The cast unboxes the PropertyIndex stored with the property at registration; a
            // property data object of another type would make this cast throw.
            switch ((PropertyIndex)propertyData)
            {
                // Double values
                case PropertyIndex.Station:
                    // The cast assumes instanceData is a CantStationPoint, which holds for
                    // instances of the class built above.
                    ret = ((CantStationPoint)instanceData).Station;
                    break;

                case PropertyIndex.Cant:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::Cant 
                    ret = ((CantStationPoint)instanceData).Cant;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.Radius:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::Radius 
                    ret = ((CantStationPoint)instanceData).Radius;
                    // __PUBLISH_SECTION_END__
                    break;


                case PropertyIndex.DesignSpeed:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::DesignSpeed 
                    ret = ((CantStationPoint)instanceData).DesignSpeed;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.SubComponentParameter:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::SubComponentParameter 
                    ret = ((CantStationPoint)instanceData).SubComponentParameter;
                    // __PUBLISH_SECTION_END__
                    break;

                // An unmatched index leaves ret at its initial 0.
                default:
                    break;
            }

            return ret;
        }


        /// <summary>
        /// Writes one double property on the point; a case casts the object and assigns value to
        /// the matching member.
        /// </summary>
        private static void SetDoubleDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Double value)
        {
            switch ((PropertyIndex)propertyData)
            {
                // Double values
                case PropertyIndex.Cant:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::Cant 
                    ((CantStationPoint)instanceData).Cant = value;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.Radius:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::Radius 
                    ((CantStationPoint)instanceData).Radius = value;
                    // __PUBLISH_SECTION_END__
                    break;


                case PropertyIndex.DesignSpeed:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::DesignSpeed 
                    ((CantStationPoint)instanceData).DesignSpeed = value;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.SubComponentParameter:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::SubComponentParameter 
                    ((CantStationPoint)instanceData).SubComponentParameter = value;
                    // __PUBLISH_SECTION_END__
                    break;

                // Indices with no case here fall to default, and the write is dropped without any
                // error.
                default:
                    break;
            }
        }

        /// <summary>
        /// Reads the integer property; SubComponentIndex is the only case, so any other index
        /// returns 0.
        /// </summary>
        private static Int32 GetIntDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            Int32 ret = 0;
            switch ((PropertyIndex)propertyData)
            {
                // Integer values
                case PropertyIndex.SubComponentIndex:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::SubComponentIndex 
                    ret = ((CantStationPoint)instanceData).SubComponentIndex;
                    // __PUBLISH_SECTION_END__
                    break;

                default:
                    break;
            }

            return ret;
        }

        /// <summary>
        /// Writes SubComponentIndex from value; other indices are ignored through the default case.
        /// </summary>
        private static void SetIntDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, Int32 value)
        {
            switch ((PropertyIndex)propertyData)
            {
                // Integer values
                case PropertyIndex.SubComponentIndex:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::SubComponentIndex 
                    ((CantStationPoint)instanceData).SubComponentIndex = value;
                    // __PUBLISH_SECTION_END__
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// Reads a boolean property; Adverse, Scissors and Fixed each map to the member of the same
        /// name on the point.
        /// </summary>
        private static bool GetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal)
        {
            // The default result is false, returned for any index without a case.
            bool ret = false;
            switch ((PropertyIndex)propertyData)
            {
                // Boolean values
                case PropertyIndex.Adverse:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::Adverse 
                    ret = ((CantStationPoint)instanceData).Adverse;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.Scissors:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::Scissors 
                    ret = ((CantStationPoint)instanceData).Scissors;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.Fixed:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property getter CantStationPoint::Fixed 
                    ret = ((CantStationPoint)instanceData).Fixed;
                    // __PUBLISH_SECTION_END__
                    break;

                default:
                    break;
            }

            return ret;
        }

        /// <summary>
        /// Writes a boolean property onto the point; for example, setting Fixed to true assigns
        /// true to the point's Fixed member.
        /// </summary>
        private static void SetBooleanDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propVal, bool value)
        {
            switch ((PropertyIndex)propertyData)
            {
                // Boolean values
                case PropertyIndex.Adverse:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::Adverse 
                    ((CantStationPoint)instanceData).Adverse = value;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.Scissors:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::Scissors 
                    ((CantStationPoint)instanceData).Scissors = value;
                    // __PUBLISH_SECTION_END__
                    break;

                case PropertyIndex.Fixed:
                    // __PUBLISH_SECTION_START__

                    // WORKING:  Generated c# property setter CantStationPoint::Fixed 
                    ((CantStationPoint)instanceData).Fixed = value;
                    // __PUBLISH_SECTION_END__
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// Returns the current option value as a handle through the out parameter rather than a
        /// return value.
        /// </summary>
        private static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue)
        {
            switch ((PropertyIndex)propertyData)
            {
                case PropertyIndex.TransitionType:
                    {
                        // The handle comes from the point's TransitionEntry, so the EC value
                        // reflects whatever entry the point holds now.
                        optionEntryHandle = ((CantStationPoint)instanceData).TransitionEntry.OptionEntryHandle;
                        break;
                    }

                case PropertyIndex.CurvatureType:
                    {
                        optionEntryHandle = ((CantStationPoint)instanceData).CurvatureEntry.OptionEntryHandle;
                        break;
                    }

                default:
                    // C# requires the out parameter to be assigned on every path, so indices that
                    // are not options give a null handle.
                    optionEntryHandle = null;
                    break;
            }
        }

        /// <summary>
        /// Takes a handle from the EC layer and wraps it in a typed OptionEntry before storing it
        /// on the point.
        /// </summary>
        private static void SetOptionDelegate(Object instanceData, Object propertyData, Int32 arrayIndex, IECPropertyValue propValue, OptionEntryHandle value)
        {
            switch ((PropertyIndex)propertyData)
            {
                // A new OptionEntry typed on ICantPoint.TransitionType replaces the point's
                // TransitionEntry, so nothing is changed in place.
                case PropertyIndex.TransitionType:
                    {
                        ((CantStationPoint)instanceData).TransitionEntry = new OptionEntry<Bentley.RalmeNo.LinearGeometry.ICantPoint.TransitionType>(value);
                        break;
                    }

                // CurvatureType is wrapped as an OptionEntry typed on CurvatureBend; with no
                // default case, any other index leaves the point untouched.
                case PropertyIndex.CurvatureType:
                    {
                        ((CantStationPoint)instanceData).CurvatureEntry = new OptionEntry<Bentley.RalmeNo.LinearGeometry.CurvatureBend>(value);
                        break;
                    }
            }
        }

        /// <summary>
        /// Returns the holder that stores the related object for one side of a relationship, or
        /// null when the instance or the relationship does not match.
        /// </summary>
        private static IObjectHolder GetObjectHolder(Object instance, Bentley.ECObjects.Schema.DirectedRelationship relation)
        {
            // The as cast yields null for anything that is not a CantStationPoint, which sends
            // control straight to the final return null.
            CantStationPoint castedInstance = instance as CantStationPoint;
            if (castedInstance != null)
            {
                // Relationships are matched by exact class name, so a renamed relationship class
                // in the schema would no longer reach either case.
                switch (relation.RelationshipClass.Name)
                {
                    case "CantEntity__CantStationPoint":
                        // Only the Backward direction, from point to parent CantEntity, returns
                        // ParentHolder; a Forward request breaks out and returns null.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) // from CantStationPoint to CantEntity
                            return castedInstance.ParentHolder;
                        break;

                    case "CantStationPoint__ConstrainedPoint":
                        // Only the Forward direction, from point to ConstrainedPoint, returns
                        // ConstrainedPointHolder.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward) // from CantStationPoint to ConstrainedPoint
                            return castedInstance.ConstrainedPointHolder;
                        break;


                }
            }
            // Reached for non-CantStationPoint instances, unknown relationship names and
            // mismatched directions.
            return null;

        }

        /// <summary>
        /// Stores a holder on the point for one relationship side; it mirrors GetObjectHolder, so a
        /// holder set here is the one the getter returns for the same name and direction.
        /// </summary>
        private static void SetObjectHolder(Object instance, Bentley.ECObjects.Schema.DirectedRelationship relation, IObjectHolder holder)
        {
            // A non-CantStationPoint instance makes the method return without storing anything.
            CantStationPoint castedInstance = instance as CantStationPoint;
            if (castedInstance != null)
            {
                switch (relation.RelationshipClass.Name)
                {
                    case "CantEntity__CantStationPoint":
                        // The holder is stored as ParentHolder only for the Backward direction;
                        // other directions leave it unchanged.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Backward) // from CantStationPoint to CantEntity
                            castedInstance.ParentHolder = holder;
                        break;

                    case "CantStationPoint__ConstrainedPoint":
                        // The holder is stored as ConstrainedPointHolder only for the Forward
                        // direction; an unknown relationship name stores nothing.
                        if (relation.RelatedDirection == RelatedInstanceDirection.Forward) // from CantStationPoint to ConstrainedPoint
                            castedInstance.ConstrainedPointHolder = holder;
                        break;


                }
            }
        }

        #endregion
    }
}
