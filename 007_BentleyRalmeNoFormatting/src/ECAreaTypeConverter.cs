using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.UI;
using System.Linq;

namespace Bentley.RalmeNo.Formatting
{
    /// <summary>
    /// Provides an ECExtended type for area values.
    /// </summary>
    /// <remarks>
    /// ECExtended type-aware components will be able to do proper conversions from the native double value to a text string
    /// that obeys the user's currently selected format and unit set and which can be converted back into a double. Components
    /// must go though ECProperties and ECPropertyPane.CreateECProperty in order to take advantage of extended type mechanism.
    /// </remarks> 
    public class ECAreaTypeConverter
    {
        /// <summary>
        /// The unique Format GUID for the Area format.
        /// </summary>
        public const string FormatGuid = "{CDB5BA42-6653-4b8a-A187-8339AE720A17}";

        /// <summary>
        /// Gets an appropriate IECInstance to use as ExtendedType for display and editing
        /// of area length values.
        /// </summary>
        public static IECInstance ExtendedType
        {
            // Each read builds a new instance of the standard Area extended type. This class is
            // never a converter itself.
            get { return ECHelper.GetExtendedTypeForPropertyExtendedType(ECPropertyPane.PropertyExtendedType.Area); }
        }


        /// <summary>
        /// The private constructor stops instances from being created. The class only holds the
        /// GUID and the ExtendedType property.
        /// </summary>
        private ECAreaTypeConverter()
            {
            }
        }
}
