using Bentley.Exceptions;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using Bentley.GeometryNET;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// ECTypeConverter for Slopes (generic) 
    /// </summary>
    public class ECSlopeTypeConverter : BaseTypeConverter
        {

        /// <summary>
        /// Each subclass declares its own s_ExtendedType, so the cached instances stay separate.
        /// </summary>
        private static IECInstance s_ExtendedType;

        const string TypeName = "Slope";
        /// <summary>
        /// The unique Format GUID for the Slope format.
        /// </summary>
        public const string FormatGuid = "{83B77A28-82B6-4e35-B731-438478B4546A}";

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType in ECProperty editors for presentation of ECProperty of this type
        /// </summary>
        public static IECInstance ExtendedType
            {
            get
                {
                if (null == s_ExtendedType)
                    {
                    s_ExtendedType = ECPropertyPane.CreateExtendedType (TypeName);
                    ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ECSlopeTypeConverter));
                    }

                return s_ExtendedType;
                }
            }

        /// <summary>
        /// Constructor. Available for subclassing and setting a defaul value for the Slope flags.
        /// </summary>
        /// <remarks>This uses the Variant and OptionalValue ECTypeConverters
        /// to manage this extended type.</remarks>
        public ECSlopeTypeConverter ()
            : base (new System.Guid (FormatGuid), NaNProcessing.None)
            {
            // Flags value 0 for the generic slope. The subclasses set 3 for ratio and 4 for angle.
            // Their meaning is defined by BaseTypeConverter.
            FlagsCore = 0;
            }
        }

    /// <summary>
    /// ECTypeConverter for Slopes of type Ratio
    /// </summary>
    public class ECSlopeRatioTypeConverter : ECSlopeTypeConverter
        {
        /// <summary>
        /// This cache is separate from the base class's, so ratio and generic slope never share an
        /// extended type.
        /// </summary>
        private static IECInstance s_ExtendedType;

        const string RatioTypeName = "Civil.UserInterface.SlopeRatio";
        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType in ECProperty editors for presentation of ECProperty of this type
        /// </summary>
        public static new IECInstance ExtendedType
            {
            get
                {
                if (null == s_ExtendedType)
                    {
                    s_ExtendedType = ECPropertyPane.CreateExtendedType (RatioTypeName);
                    ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ECSlopeRatioTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        /// <summary>
        /// Constructor
        /// </summary>
        public ECSlopeRatioTypeConverter() : base ()
            {
            // Runs after the base constructor has set 0, so the value 3 is the one that stays.
            FlagsCore = 3;
            }
        }

    /// <summary>
    /// ECTypeConverter for Slopes of type angle
    /// </summary>
    public class ECSlopeAngleTypeConverter : ECSlopeTypeConverter
        {
        private static IECInstance s_ExtendedType;

        const string AngleTypeName = "Civil.UserInterface.SlopeAngle";
        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType in ECProperty editors for presentation of ECProperty of this type
        /// </summary>
        public static new IECInstance ExtendedType
            {
            get
                {
                if (null == s_ExtendedType)
                    {
                    s_ExtendedType = ECPropertyPane.CreateExtendedType (AngleTypeName);
                    ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ECSlopeAngleTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        /// <summary>
        /// Constructor
        /// </summary>
        public ECSlopeAngleTypeConverter () : base ()
            {
            // Runs after the base constructor has set 0, so the value 4 is the one that stays.
            FlagsCore = 4;
            }
        }
    }
