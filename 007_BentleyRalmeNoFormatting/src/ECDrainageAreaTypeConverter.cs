using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Type converter class for converting Drainage Area
    /// </summary>
    public class ECDrainageAreaTypeConverter : BaseTypeConverter
        {
        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECDrainageAreaTypeConverter()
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
                // Built lazily on first access and reused afterwards. The check is not locked, so
                // two threads could each create an instance.
                if (s_ExtendedType == null)
                    {
                    s_ExtendedType = ECPropertyPane.CreateExtendedType(TypeName);
                    // Links the extended type back to this converter so the property pane uses it
                    // for DrainageArea values.
                    ECPropertyPane.SetExtendedTypeTypeConverter(s_ExtendedType, typeof(ECDrainageAreaTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        #endregion Public Properties

        #region Private Data
        private static IECInstance s_ExtendedType = null;
        /// <summary>
        /// Public because other code refers to this format by the same identifier that the
        /// constructor parses.
        /// </summary>
        public const string FormatGuid = "{0365bf64-d98a-464f-98a2-7d4b9f621a3c}";
        private const string TypeName = "DrainageArea";
        #endregion Private Data
        }//class end
    }//namespace end
