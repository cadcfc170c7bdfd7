/*
 * Converts between the Civil and the EC presentation filter return values by casting their integer
 * values. Only Civil values up to 2 map across; any higher value becomes the EC default.
 */
using Bentley.ECObjects.UI;

namespace Bentley.RalmeNo.UI.Controls
    {
    public sealed class CivilECPresentationFilterHelper
        {
        public static CivilPresentationFilterReturnValue CivilFromPresentationFilterReturnValue(PresentationFilterReturnValue value)
            {
            // Casts by underlying number with no range check, so every EC value keeps its integer
            // in the Civil enum.
            return (CivilPresentationFilterReturnValue)value;
            }

        public static PresentationFilterReturnValue PresentationFilterReturnValueFromCivil(CivilPresentationFilterReturnValue value)
            {
            // Values whose integer is at most 2 are cast straight across; for example Civil value
            // 3 falls through to default, which is integer 0.
            if ((int)value <= 2)
                {
                return (PresentationFilterReturnValue)value;
                }
            return default(PresentationFilterReturnValue);
            }
        }
    }
