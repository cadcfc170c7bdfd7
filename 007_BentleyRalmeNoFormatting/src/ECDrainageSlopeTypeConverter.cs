using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Type converter class for converting Drainage Slope
    /// </summary>
    public class ECDrainageSlopeTypeConverter : BaseTypeConverter
        {
        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECDrainageSlopeTypeConverter()
            : base(new Guid(FormatGuid), NaNProcessing.None)
            {
            }
        #endregion Constructor

        #region Public Properties

        /// <summary>
        /// Gets the IECInstance to be used for the extended type
        /// </summary>
        /// <value>The extended type.</value>
        public static IECInstance ExtendedType
            {
            get
                {
                if (s_ExtendedType == null)
                    {
                    // Created once and then cached for all later calls.
                    s_ExtendedType = ECPropertyPane.CreateExtendedType(TypeName);
                    // Associates the DrainageSlope extended type with this converter class.
                    ECPropertyPane.SetExtendedTypeTypeConverter(s_ExtendedType, typeof(ECDrainageSlopeTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        #endregion Public Properties

        #region Private Data
        private static IECInstance s_ExtendedType = null;
        /// <summary>
        /// Identifies the slope format; the constructor parses it, so it must stay a valid GUID
        /// string.
        /// </summary>
        public const string FormatGuid = "{358ec804-1563-4c22-a97c-3531eadfbec0}";
        private const string TypeName = "DrainageSlope";
        #endregion Private Data
        }//class end
    }//namespace end
