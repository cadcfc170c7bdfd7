using System;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// Type converter class for converting Distancee
    /// </summary>
    public class ECDistanceTypeConverter : BaseTypeConverter
        {

        #region Public Fields

        /// <summary>
        /// Identifier of the distance format
        /// </summary>
        public new const string FormatGuid = "{FBC1D0E6-22FA-4219-B464-4A605CBABD3C}";

        #endregion Public Fields


        #region Constructor

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECDistanceTypeConverter()
            : this(DistanceEntryFormat.Default, NaNProcessing.None)
            {
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="allowNaN">NaNProcessing.Allow, NaNProcessing.Constrain, NaNProcessing.Reject, NaNProcessing.None</param>
        protected ECDistanceTypeConverter(DistanceEntryFormat flags, NaNProcessing allowNaN)
            : base(new Guid(ECDistanceTypeConverter.FormatGuid), allowNaN)
            {
            // The entry-format flags are stored in their integer form in the base converter.
            FlagsCore = (int)flags;
            }

        #endregion Constructor

        #region Public Static Methods

        /// <summary>
        /// Gets the IECInstance to be used for the extended type
        /// </summary>
        /// <param name="allowNaN">Allow Nan value in the output</param>
        public static IECInstance GetExtendedType(NaNProcessing allowNaN)
            {
            // The allowNaN argument has no effect here; every call returns the Distance extended
            // type.
            return ECHelper.GetExtendedTypeForPropertyExtendedType(ECPropertyPane.PropertyExtendedType.Distance);
            }

        /// <summary>
        /// Overload that lets callers ask for any pane extended type, not only Distance.
        /// </summary>
        public static IECInstance GetExtendedType(ECPropertyPane.PropertyExtendedType propertyExtendedType)
            {
            return ECHelper.GetExtendedTypeForPropertyExtendedType(propertyExtendedType);
            }

        /// <summary>
        /// Not cached locally; each read is resolved again through ECHelper.
        /// </summary>
        public static IECInstance ExtendedType
            {
            get { return GetExtendedType(NaNProcessing.None); }
            }

        #endregion Public Static Methods
        }//class end
    }//namespace end
