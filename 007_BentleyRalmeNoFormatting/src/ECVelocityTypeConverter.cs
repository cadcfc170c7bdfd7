using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// TypeConverter for "velocity" which is simply a double representing meters per second.
    /// </summary>
    public class ECVelocityTypeConverter : BaseTypeConverter
        {
        private static IECInstance s_ExtendedType;

        /// <summary>
        /// The type name carries the prefix used for custom types here.
        /// </summary>
        const string TypeName = "Civil.UserInterface.Velocity";
        /// <summary>
        /// The unique Format GUID for the velocity format.
        /// </summary>
        public const string FormatGuid = "{AB9AC2EC-0497-4721-925F-64E17E460A7C}";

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
                    // Binds the cached extended type to this converter class on first use.
                    ECPropertyPane.SetExtendedTypeTypeConverter (s_ExtendedType, typeof (ECVelocityTypeConverter));
                    }

                return s_ExtendedType;
                }
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECVelocityTypeConverter()
            : base (new Guid (FormatGuid), NaNProcessing.None)
            {
            }
        }
    }
