/*
 * WPF validation rule that accepts a station only when an alignment is chosen and AlignmentUtility
 * finds the station valid on that alignment. A failure message quotes the alignment's start and
 * end stations.
 */
using System.Globalization;
using System.Windows.Controls;

namespace Common
{
    public class AlignmentStationRule : ValidationRule
    {
        public AlignmentStationRuleWrapper Wrapper { get; set; }
        public AlignmentStationRule()
        {
        }

        public override ValidationResult Validate(object value,
          CultureInfo cultureInfo)
        {
            // Wrapper must be assigned before validation runs, because it is read without a null
            // check.
            string alignmentName = Wrapper.AlignmentName;
            if (string.IsNullOrEmpty(alignmentName))
            {
                return new ValidationResult(false, "You must select an alignment");
            }

            string station = (string)value;
            bool rc = AlignmentUtility.ValidStation(alignmentName, station, out bool wasOutOfBounds);
            if (!rc)
            {
                return new ValidationResult(false, "Station must be between " + AlignmentUtility.GetStartStation(alignmentName) + " and " + AlignmentUtility.GetEndStation(alignmentName));
            }

            return ValidationResult.ValidResult;
        }
    }
}
