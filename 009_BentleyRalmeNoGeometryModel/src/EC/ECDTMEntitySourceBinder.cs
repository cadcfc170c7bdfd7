/*
 * Builds the abstract EC class for DTMEntitySource, the base that the import and survey source
 * classes build on, on top of ECEntityBinder.Class. Properties are tagged with PropertyIndex
 * values and read or written through long, double and option delegates that switch on that tag.
 * The definition also registers an object-list handler for the status relationship, an
 * object-holder handler for the link back to the target DTM entity, and a unit-conversion handler
 * that rescales the three length-like values. Everything is built once on the first Class access.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Lightweight;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel.EC
    {
    public class ECDTMEntitySourceBinder

        {
        #region DTMEntitySource EC class and EC properties(hard coded strings)

        /// <summary>
        /// EC class name. The property names carry a "DTMEntitySource_" prefix so they stay
        /// distinct from properties of derived classes.
        /// </summary>
        private const string CLASS_DTMEntitySource = "DTMEntitySource";

        private const string PROP_UserTagRange = "DTMEntitySource_UserTagRange";
        private const string PROP_UserTag = "DTMEntitySource_UserTag";
        private const string PROP_PointTolerance = "DTMEntitySource_PointTolerance";
        private const string PROP_LineTolerance = "DTMEntitySource_LineTolerance";
        private const string PROP_EdgeOption = "DTMEntitySource_EdgeOption";
        private const string PROP_MaxSideLength = "DTMEntitySource_MaxSideLength";
        
        #endregion

        /// <summary>
        /// Cached definition: it is null until the first Class get.
        /// </summary>
        static ModelLightweightClass m_class;

        public static ModelLightweightClass Class
            {
            get
                {
                // This body runs only once; derived binders such as the import and survey source
                // binders reach it by evaluating this property during their own build.
                if (null == m_class)
                    {
                    // CreateAbstract is used here, unlike the derived binders, and no factory
                    // delegate is passed.
                    m_class = ModelLightweightClass.CreateAbstract<DTMEntitySource>(CLASS_DTMEntitySource,
                                                                                    ECEntityBinder.Class);
                    LightweightInt64Type longType =
                        new LightweightInt64Type(GetLongHandler, SetLongHandler);
                    LightweightDoubleType doubleType =
                        new LightweightDoubleType(GetDoubleHandler, SetDoubleHandler);
                    LightweightOptionType optionType =
                        new LightweightOptionType(GetOptionDelegate, SetOptionDelegate);
                    // Both object delegates are registered before the properties; they key on
                    // relationship class names, not on PropertyIndex.
                    m_class.SetObjectListDelegates(SetObjectListHandler, GetObjectListHandler);
                    m_class.SetObjectHolderDelegates(SetObjectHolderHandler, GetObjectHolderHandler);

                    LightweightProperty prop;

                    // UserTagRange and UserTag share longType. Only UserTag has a case in
                    // SetLongHandler, so UserTagRange can be read but writes to it are dropped.
                    prop = new LightweightProperty(PROP_UserTagRange, longType, PropertyIndex.UserTagRange);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_UserTag, longType, PropertyIndex.UserTag);
                    m_class.Add(prop);

                    //DoubleType:
                    prop = new LightweightProperty(PROP_PointTolerance, doubleType, PropertyIndex.PointTolerance);
                    m_class.Add(prop);
                    prop = new LightweightProperty(PROP_LineTolerance, doubleType, PropertyIndex.LineTolerance);
                    m_class.Add(prop);

                    //Option Type:
                    prop = new LightweightProperty(PROP_EdgeOption, optionType, PropertyIndex.EdgeOption);
                    m_class.Add(prop);

                    // MaxSideLength reuses doubleType with the two tolerances, so GetDoubleHandler
                    // and SetDoubleHandler must handle its index too.
                    prop = new LightweightProperty(PROP_MaxSideLength, doubleType, PropertyIndex.MaxSideLength);
                    m_class.Add(prop);

                    // Registered so that ConvertUnits rescales the length values when coordinates
                    // are converted.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                    }

                return m_class;
                }
            }

        #region Implementation details
             
        /// <summary>
        /// Multiplies the two tolerances and MaxSideLength by CoordinateScaleFactor. For example, a
        /// factor of 0.3048 turns a LineTolerance of 10 into 3.048. UserTag values and EdgeOption
        /// are left alone, and instanceData must be a DTMEntitySource because the casts are not
        /// checked.
        /// </summary>
        private static ConversionResult ConvertUnits(object instanceData, ConvertUnitsInfo conversionInfo)
            {
            (instanceData as DTMEntitySource).LineTolerance =
                (instanceData as DTMEntitySource).LineTolerance*conversionInfo.CoordinateScaleFactor;

            (instanceData as DTMEntitySource).PointTolerance =
                (instanceData as DTMEntitySource).PointTolerance*conversionInfo.CoordinateScaleFactor;

            (instanceData as DTMEntitySource).MaxSideLength = (instanceData as DTMEntitySource).MaxSideLength *
                                                              conversionInfo.CoordinateScaleFactor;
            // Changed is returned on every call, including when the factor is 1.
            return ConversionResult.Changed;
            }

        /// <summary>
        /// Writes a long property. Only UserTag is writable; UserTagRange and any other index are
        /// ignored, as is an instance of another type.
        /// </summary>
        private static void SetLongHandler(object instanceData, object propertyData, int arrayIndex,
                                           IECPropertyValue propVal, long value)
            {
            DTMEntitySource dtmEntity = instanceData as DTMEntitySource;
            if (null != dtmEntity)
                {
                switch ((PropertyIndex) propertyData)
                    {
                    case PropertyIndex.UserTag:
                        dtmEntity.UserTag = value;
                        break;
                    }
                }
            }

        /// <summary>
        /// Reads UserTagRange or UserTag as a long. Any other index, or an instance that is not a
        /// DTMEntitySource, reads as 0.
        /// </summary>
        private static long GetLongHandler(object instanceData, object propertyData, int arrayIndex,
                                           IECPropertyValue propVal)
            {
            DTMEntitySource dtmEntity = instanceData as DTMEntitySource;
            if (null != dtmEntity)
                {
                switch ((PropertyIndex) propertyData)
                    {
                    case PropertyIndex.UserTagRange:
                        // UserTagRange is cast explicitly to long, so the value the EC layer sees
                        // is its 64-bit numeric form.
                        return (long)dtmEntity.UserTagRange;

                    case PropertyIndex.UserTag:
                        return dtmEntity.UserTag;
                    }
                }
            return 0;
            }

        /// <summary>
        /// Hands the status list EC supplies to the instance's ObjectStatusList. This happens only
        /// for the "DTMEntitySource__ObjectStatus" relationship in the forward direction; other
        /// calls change nothing.
        /// </summary>
        private static void SetObjectListHandler(object instance, DirectedRelationship relation, IList list)
            {
            if (relation.RelationshipClass.Name == "DTMEntitySource__ObjectStatus")
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    DTMEntitySource entitySource = instance as DTMEntitySource;

                    if (null != entitySource)
                        entitySource.ObjectStatusList = list;
                    }
            }

          /// <summary>
          /// Returns ObjectStatusList under the same name and direction checks as
          /// SetObjectListHandler, so a list that was set can be read back.
          /// </summary>
          private static IList GetObjectListHandler(object instance, DirectedRelationship relation)
            {
            if (relation.RelationshipClass.Name == "DTMEntitySource__ObjectStatus")
                if (relation.RelatedDirection == RelatedInstanceDirection.Forward)
                    {
                    DTMEntitySource entitySource = instance as DTMEntitySource;

                    if (null != entitySource)
                        return entitySource.ObjectStatusList;
                    }

            // Null for other relationships, the backward direction or instances of another type.
            return null;
            }

        #endregion.

        #region DTMEntitySource Model code

        #region Double related
        /// <summary>
        /// Writes PointTolerance, LineTolerance or MaxSideLength, which are the same three fields
        /// ConvertUnits scales. Other indexes are ignored.
        /// </summary>
        private static void SetDoubleHandler(object instanceData, object propertyData, int arrayIndex,
                                                      IECPropertyValue propVal, double value)
            {
            DTMEntitySource dtmEntity = instanceData as DTMEntitySource;
            if (null != dtmEntity)
                {
                switch ((PropertyIndex) propertyData)
                    {
                    case PropertyIndex.PointTolerance:
                        dtmEntity.PointTolerance = value;
                        break;
                    case PropertyIndex.LineTolerance:
                        dtmEntity.LineTolerance = value;
                        break;
                    case PropertyIndex.MaxSideLength:
                        {
                       dtmEntity.MaxSideLength = value;
                        break;
                        }
                    }
                }
            }

        /// <summary>
        /// Reads the three double properties. Any other index, or an instance that is not a
        /// DTMEntitySource, reads as 0.
        /// </summary>
        private static double GetDoubleHandler(object instanceData, object propertyData, int arrayIndex,
                                                      IECPropertyValue propVal)
            {
            DTMEntitySource dtmEntity = instanceData as DTMEntitySource;
            if (null != dtmEntity)
                {
                switch ((PropertyIndex)propertyData)
                    {
                    case PropertyIndex.LineTolerance: return dtmEntity.LineTolerance;
                    case PropertyIndex.PointTolerance: return dtmEntity.PointTolerance;
                    case PropertyIndex.MaxSideLength: return dtmEntity.MaxSideLength;
                    }
                }
            return 0;
            }
        #endregion Double related

        #region Option Type
        /// <summary>
        /// Exposes EdgeOption through the handle of its OptionEntry wrapper. Any other index gives
        /// a null handle; because optionEntryHandle is an out parameter, it is assigned on both
        /// paths.
        /// </summary>
        public static void GetOptionDelegate(out OptionEntryHandle optionEntryHandle, object instanceData,
                                  object propertyData, int arrayIndex, IECPropertyValue propValue)
            {
            DTMEntitySource dtmEntity = instanceData as DTMEntitySource;

            if ((PropertyIndex)propertyData == PropertyIndex.EdgeOption)
                {
                OptionEntry<Bentley.TerrainModelNET.DTMEdgeOption> opEntry = dtmEntity.EdgeOption;
                // The EC layer receives the handle rather than the wrapper itself.
                optionEntryHandle = opEntry.OptionEntryHandle;
                return;
                }
            optionEntryHandle = null;
            }

        /// <summary>
        /// Builds a new OptionEntry around the supplied handle and stores it as EdgeOption. Other
        /// indexes are ignored.
        /// </summary>
        public static void SetOptionDelegate(object instanceData, object propertyData, int arrayIndex,
                                  IECPropertyValue propValue, OptionEntryHandle value)
            {
            DTMEntitySource dtmEntity = instanceData as DTMEntitySource;

            if ((PropertyIndex)propertyData == PropertyIndex.EdgeOption)
                {
                dtmEntity.EdgeOption = new OptionEntry<Bentley.TerrainModelNET.DTMEdgeOption>(value);
                }
            }
        #endregion Option Type

        #region Object holder
        /// <summary>
        /// Gives the holder of the target DTM entity only for "DTMEntity__DTMEntitySource" seen in
        /// the backward direction, which is from the source to its entity. All other calls return
        /// null.
        /// </summary>
        public static IObjectHolder GetObjectHolderHandler(object instance, DirectedRelationship relation)
            {
            if (relation.RelationshipClass.Name == "DTMEntity__DTMEntitySource")
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    return (instance as DTMEntitySource).TargetDTMEntityHolder;
            return null;
            }


        /// <summary>
        /// Stores the target entity holder under the same name and direction checks as
        /// GetObjectHolderHandler. The instance is cast without a check, so it must be a
        /// DTMEntitySource.
        /// </summary>
        public static void SetObjectHolderHandler(object instance, DirectedRelationship relation,
                                                   IObjectHolder objectHolder)
            {
            if (relation.RelationshipClass.Name == "DTMEntity__DTMEntitySource")
                if (relation.RelatedDirection == RelatedInstanceDirection.Backward)
                    (instance as DTMEntitySource).TargetDTMEntityHolder = objectHolder;
            }
        #endregion Object holder
        #endregion DTMEntitySource Model code

        /// <summary>
        /// Property tags passed as propertyData; they start at 0 here and need only be unique
        /// within this class.
        /// </summary>
        private enum PropertyIndex : int
            {
            UserTagRange = 0,
            UserTag = 1,
            PointTolerance = 2,
            LineTolerance = 3,
            EdgeOption = 4,
            MaxSideLength = 5,
            }
        }
    }
