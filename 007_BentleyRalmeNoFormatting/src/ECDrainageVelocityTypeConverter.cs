using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Type converter class for converting Drainage Velocity
    /// </summary>
    public class ECDrainageVelocityTypeConverter : BaseTypeConverter
        {
        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECDrainageVelocityTypeConverter()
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
                    // Created once and then cached. The check is not locked, so concurrent first
                    // calls can race.
                    s_ExtendedType = ECPropertyPane.CreateExtendedType(TypeName);
                    // Associates the DrainageVelocity extended type with this converter so the
                    // property pane picks it up.
                    ECPropertyPane.SetExtendedTypeTypeConverter(s_ExtendedType, typeof(ECDrainageVelocityTypeConverter));
                    }

                return s_ExtendedType;
                }
            }
        #endregion Public Properties

        #region Private Data
        private static IECInstance s_ExtendedType = null;
        /// <summary>
        /// Parsed into a Guid in the constructor, so an invalid string throws when the converter is
        /// constructed.
        /// </summary>
        public const string FormatGuid = "{9a3b6524-0849-4fae-9c32-5a3b2b7721dc}";
        private const string TypeName = "DrainageVelocity";
        #endregion Private Data
        }//class end
    }//namespace end
