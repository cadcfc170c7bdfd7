using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;

namespace Bentley.RalmeNo.Formatting
    {
    /// <summary>
    /// ECTypeConverter <see cref="BaseTypeConverter"/> for Angle entries. 
    /// </summary>
    public class ECAngleTypeConverter : BaseTypeConverter
        {

        /// <summary>
        /// The unique Format GUID for the Angle format.
        /// </summary>
        public const string FormatGuid = "{FD065C94-3891-488c-A195-4EE3428CB6B9}";

        /// <summary>
        /// A variant that accepts NaN entries. It is private, so only nested code can create it.
        /// </summary>
        private class ECNaNAngleTypeConverter : ECAngleTypeConverter
            {
            public ECNaNAngleTypeConverter()
                : base (NaNProcessing.Allowed)
                {
                }
            }

        /// <summary>
        /// Constructor.
        /// </summary>
        public ECAngleTypeConverter () : this (NaNProcessing.None)
            {
            }

        /// <summary>
        /// Constructor. 
        /// </summary>
        /// <param name="allowNaN">Set to true (allow) if you want non numeric
        /// ECProperty values in editors. Consumers have to supply NaN values
        /// themselves.</param>
        /// <remarks>This uses the Variant and OptionalValue ECTypeConverters
        /// to manage this extended type.</remarks>
        protected ECAngleTypeConverter (NaNProcessing allowNaN)
            : base (new Guid (FormatGuid), allowNaN)
            {
            }
        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType in ECProperty editors for presentation of ECProperty of this type
        /// </summary>
        public static IECInstance GetExtendedType (NaNProcessing allowNaN)
            {
            // The allowNaN argument is ignored. Both settings return the same standard Angle
            // extended type.
            return ECHelper.GetExtendedTypeForPropertyExtendedType (ECPropertyPane.PropertyExtendedType.Angle);
            }

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType for display and editing
        /// of angle values.
        /// </summary>
        public static IECInstance ExtendedType
            {
            // A new instance is built on every read, because GetExtendedType does not cache.
            get { return GetExtendedType (NaNProcessing.None); }
            }
        }
    }
