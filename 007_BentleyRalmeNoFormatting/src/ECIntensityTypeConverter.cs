using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Type converter class for converting Intensity
    /// </summary>
    public class ECIntensityTypeConverter : BaseTypeConverter
        {
        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECIntensityTypeConverter()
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
                    // Associates the Intensity extended type with this converter class.
                    ECPropertyPane.SetExtendedTypeTypeConverter(s_ExtendedType, typeof(ECIntensityTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        #endregion Public Properties

        #region Private Data
        private static IECInstance s_ExtendedType = null;
        /// <summary>
        /// Written without braces, unlike the other format ids; the Guid constructor accepts both
        /// forms.
        /// </summary>
        public const string FormatGuid = "c04404cf-1e65-4649-8133-2ccc60284ce7";
        private const string TypeName = "Intensity";
        #endregion Private Data
        }//class end
    }//namespace end
