using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Type converter class for converting Flow
    /// </summary>
    public class ECFlowTypeConverter : BaseTypeConverter
        {
        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECFlowTypeConverter()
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
                    // Created once and then cached, the same pattern as the drainage converters.
                    s_ExtendedType = ECPropertyPane.CreateExtendedType(TypeName);
                    // Associates the Flow extended type with this converter class.
                    ECPropertyPane.SetExtendedTypeTypeConverter(s_ExtendedType, typeof(ECFlowTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        #endregion Public Properties

        #region Private Data
        private static IECInstance s_ExtendedType = null;
        /// <summary>
        /// Identifies the flow format; it is parsed by the constructor.
        /// </summary>
        public const string FormatGuid = "{744ca4e2-291e-458c-aed2-0534f304f90f}";
        private const string TypeName = "Flow";
        #endregion Private Data
        }//class end
    }//namespace end
