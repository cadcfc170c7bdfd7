using System;
using System.ComponentModel;
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.Dgn
    {
    /// <summary>
    /// Type converter for TrueType font names.
    /// </summary>
    /// <seealso href="BentleyStandards.chm::/ECArchitecture/PropertyEditors/TypeConverters.htm"/>
    class TTFontNameTypeConverter : ECSimpleStringListTypeConverter
        {
        /// <summary>
        /// Combo-box is exclusive (can't add other values).
        /// </summary>
        /// <param name="context"></param>
        /// <returns></returns>
        public override Boolean GetStandardValuesExclusive (ITypeDescriptorContext context)
            {
            // Returning true makes the property grid offer a fixed drop-down, so only listed font
            // names can be chosen and no free text can be typed.
            return true;
            }
        }
    }
