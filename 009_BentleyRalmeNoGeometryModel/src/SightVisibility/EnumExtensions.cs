using System;
using System.Linq;

namespace Bentley.RalmeNo.GeometryModel.SightVisibility
{
    /// <summary>
    /// Class for enumeration localization
    /// </summary>
    public static class EnumExtensions
    {
        /// <summary>
        /// Returns a localized resource for a given enumeration
        /// </summary>
        /// <typeparam name="T"> Enumeration which localization is required </typeparam>
        /// <param name="enumerationValue">Enumeration to get a value from</param>
        /// <returns>Returns localized name of the given enumeration</returns>
        public static string GetLocalizedDisplayName<T>(this T enumerationValue)
            where T : struct
        {
            // GetType boxes the value, and the struct constraint still admits non-enum types, so
            // the check below is made at run time.
            Type type = enumerationValue.GetType();
            if (!type.IsEnum)
            {
                throw new ArgumentException("enumerationValue must be of Enum type", "enumerationValue");
            }
            if (type == typeof(SightLineType))
            {
                // These two members use the "Achieved" and "NotAchieved" keys instead of their own
                // names. Every other member of this type falls through to the general lookup.
                if (enumerationValue.Equals(SightLineType.Desired))
                {
                    return StringLocalizer.Instance.GetLocalizedString("Achieved");
                }
                else if (enumerationValue.Equals(SightLineType.Unacceptable))
                {
                    return StringLocalizer.Instance.GetLocalizedString("NotAchieved");
                }
            }
            // The member name is the resource key, so renaming an enum member changes which string
            // is looked up.
            return StringLocalizer.Instance.GetLocalizedString(enumerationValue.ToString());
        }
    }
}
