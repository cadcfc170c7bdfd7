using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;
using System.Linq;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Provides an ECExtended type and base conversions to and from an optional double.
    /// </summary>
    /// <remarks>
    /// ECExtended type-aware components will be able to do proper conversions from the native double value to a text string
    /// that obeys the user's currently selected format and unit set and which can be converted back into a double. Components
    /// must go though ECProperties and ECPropertyPane.CreateECProperty in order to take advantage of extended type mechanism.
    /// </remarks> 
    public class ECTimeTypeConverter : BaseTypeConverter
        {
        /// <summary>
        /// Provides an ECExtended type IECInstance that is associated with this type converter.
        /// </summary>
        public static IECInstance ExtendedType
            {
            // Uses the cached non-NaN instance. This differs from the angle and direction
            // converters, which build a new one each time.
            get { return GetExtendedType (NaNProcessing.None); }
            }

        /// <summary>
        /// The unique Format GUID for the Time format.
        /// </summary>
        public const string FormatGuid = "{956ED571-F484-4912-BDD2-2DF077477EC1}";

        private static IECInstance s_ExtendedType;
        /// <summary>
        /// Cached separately, so the NaN and normal variants never share an instance.
        /// </summary>
        private static IECInstance s_NaNExtendedType;

        /// <summary>
        /// Type name for extended type. Custom UserInterface to avoid conflicts.
        /// </summary>
        const string TypeName = "Civil.UserInterface.Time";
        /// <summary>
        /// Type name for extended type that will tolerate nonpositive values, including NaN.
        /// </summary>
        const string NaNTypeName = "Civil.UserInterface.NaNTime";

        /// <summary>
        /// Class to customize type converter to allow for "unset" types using "-"
        /// </summary>
        class ECNaNTimeTypeConverter : ECTimeTypeConverter
            {
            /// <summary>
            /// Constructor
            /// </summary>
            public ECNaNTimeTypeConverter()
                : base (NaNProcessing.Allowed)
                    {
                    }
                }

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType for display and editing
        /// of time length values.
        /// </summary>
        /// <param name="allowNaN">Allow "-" as an incoming string.</param>
        /// <returns>IECInstance to use when setting ExtendedType on an ECProperty</returns>
        public static IECInstance GetExtendedType (NaNProcessing allowNaN)
            {
            // Each option gets its own type name and converter, so a property picks which one
            // applies by choosing the type.
            if (NaNProcessing.Allowed == allowNaN)
                {
                if (null == s_NaNExtendedType)
                    {
                    s_NaNExtendedType = ECPropertyPane.CreateExtendedType (NaNTypeName);
                    ECPropertyPane.SetExtendedTypeTypeConverter (s_NaNExtendedType, typeof (ECNaNTimeTypeConverter));
                    }

                return s_NaNExtendedType;
                }

            if (null == s_ExtendedType)
                {
                s_ExtendedType = ECPropertyPane.CreateExtendedType (TypeName);
                ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ECTimeTypeConverter));
                }

            return s_ExtendedType;
            }

        /// <summary>
        /// Constructor
        /// </summary>
        public ECTimeTypeConverter () : this (NaNProcessing.None)
            {
            }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="allowNaN">
        /// Whether or not to allow this converter to deal with non-positive values
        /// using "-". Passing Allowed will result in a separate converter.</param>
        protected ECTimeTypeConverter (NaNProcessing allowNaN)
            : base (new Guid (FormatGuid), allowNaN)
            {
            }
        }
    }
