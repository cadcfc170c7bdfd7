/*
 * Registers the SecondaryAlignment ECClass, derived from the base corridor element class, and
 * supplies its relationship and unit conversion behaviour. The Class getter builds the class once.
 * It binds the backward CorridorRule__SecondaryAlignment relationship to CorridorRuleHolder, and
 * it scales the start and stop offsets when coordinates are converted.
 */
using Bentley.RalmeNo;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Model.EC;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Lightweight;
using Bentley.RalmeNo.Geometry;
using Bentley.GeometryNET;
using Bentley.RalmeNo.Solids;
using Bentley.RalmeNo.Objects.ECDataBinder;
using Bentley.ECObjects.Instance;
using Bentley.RalmeNo.GeometryModel.EC;
using Bentley.RalmeNo.Geometry.ParametricCell;
using Bentley.RalmeNo.LinearGeometry;
using Bentley.RalmeNo.Dgn;
using Bentley.RalmeNo.Formatting;
using Bentley.RalmeNo.GeometryModel.ModelSpaceData;
using Bentley.RalmeNo.Geometry.Kernel;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.DgnPlatformNET.Elements;

namespace Bentley.RalmeNo.GeometryModel.RoadwayDesigner.EC
{
    /// <summary>
    /// Define the ECSecondaryAlignment class
    /// </summary>
    public class ECSecondaryAlignmentBinder
    {
        /// <summary>
        /// Cached lightweight class, built on the first read of Class.
        /// </summary>
        private static ModelLightweightClass m_class = null;

        //  This is the name of the ECClass described by this binder class.  The string must match that 
        //  of the ECClass in the ECSchema.
        private const string CLASS_SecondaryAlignment = "SecondaryAlignment";

        /// <summary>
        /// The private constructor means the binder is used only through Class.
        /// </summary>
        private ECSecondaryAlignmentBinder() { }

        public static ModelLightweightClass Class
        {
            get
            {
                if (m_class == null)
                {
                    #region Lightweight Class Construction
                    m_class = ModelLightweightClass.Create(
                        CLASS_SecondaryAlignment,
                        ECBaseCorridorElementBinder.Class,
                        delegate { return SecondaryAlignment.Create(); }
                        );

                    ECHelpers.SetClassIsGraphicAttribute(m_class);
                    m_class.SetObjectHolderDelegates(
                        SetObjectHolder,
                        GetObjectHolder);

                    // The offsets are lengths, so they are rescaled along with coordinates in
                    // ConvertUnits.
                    m_class.SetConvertUnitsDelegate(ConvertUnits);
                    #endregion
                }

                return m_class;
            }
        }

        /// <summary>
        /// Multiplies OffsetStart and OffsetStop by the coordinate scale factor and reports Changed
        /// on every call; for example, a factor of 0.001 turns an offset of 3500 into 3.5.
        /// </summary>
        static ConversionResult ConvertUnits(
            object instanceData,
            ConvertUnitsInfo conversionInfo)
        {
            double scaleFactor = conversionInfo.CoordinateScaleFactor;

            (instanceData as SecondaryAlignment).OffsetStart *= scaleFactor;
            (instanceData as SecondaryAlignment).OffsetStop *= scaleFactor;

            return ConversionResult.Changed;
        }

        /// <summary>
        /// Returns CorridorRuleHolder only for a backward CorridorRule__SecondaryAlignment
        /// traversal; any other name or direction gives null.
        /// </summary>
        static IObjectHolder GetObjectHolder(object instance, DirectedRelationship relation)
        {
            IObjectHolder value = null;

            if (relation.RelationshipClass.Name == "CorridorRule__SecondaryAlignment" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
            {
                return ((SecondaryAlignment)instance).CorridorRuleHolder;
            }

            return value;
        }

        /// <summary>
        /// Assigns the holder under the same name and direction test as GetObjectHolder; anything
        /// else is ignored.
        /// </summary>
        static void SetObjectHolder(object instance, DirectedRelationship relation, IObjectHolder holder)
        {
            if (relation.RelationshipClass.Name == "CorridorRule__SecondaryAlignment" && relation.RelatedDirection == RelatedInstanceDirection.Backward)
            {
                ((SecondaryAlignment)instance).CorridorRuleHolder = holder;
            }
        }
    }
}
