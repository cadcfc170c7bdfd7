using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System;

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// ECTypeConverter <see cref="BaseTypeConverter"/> for Direction entries. 
    /// </summary>
    /// <remarks>Directions are specialized to expect a bearing, north, oriented angle.</remarks>
    public class ECDirectionTypeConverter : BaseTypeConverter
        {

        /// <summary>
        /// The unique Format GUID for the Direction format.
        /// </summary>
        public const string FormatGuid = "{3C0B3CE0-FED6-4271-BCED-177B472C11D0}";

        /// <summary>
        /// A private NaN-allowing variant, the same pattern as the angle converter.
        /// </summary>
        private class ECNaNDirectionTypeConverter : ECDirectionTypeConverter
            {
            public ECNaNDirectionTypeConverter() :
                base (NaNProcessing.Allowed)
                {
                }
            }

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType for display and editing
        /// of direction values.
        /// </summary>
        public static IECInstance ExtendedType
            {
            get { return GetExtendedType (NaNProcessing.None); }
            }

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType for display and editing
        /// of direction values.
        /// </summary>
        /// <param name="allowNaN">Uses a type converter that will accommodate text - NaN.</param>
        /// <returns></returns>
        public static IECInstance GetExtendedType (NaNProcessing allowNaN)
            {
            // The allowNaN argument is ignored. A new standard Direction extended type is returned
            // on each call.
            return ECHelper.GetExtendedTypeForPropertyExtendedType (ECPropertyPane.PropertyExtendedType.Direction);
            }

        /// <summary>
        /// Constructor
        /// </summary>
        public ECDirectionTypeConverter () : this (NaNProcessing.None)
            {
            }
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="allowNaN">If true (allow) values of not-a-number are accommodated, e.g. "-"</param>
        /// <remarks>This uses the Variant and OptionalValue ECTypeConverters
        /// to manage this extended type.</remarks>
        protected ECDirectionTypeConverter (NaNProcessing allowNaN)
            : base (new Guid (FormatGuid), allowNaN)
            {
            }
        }
    }
