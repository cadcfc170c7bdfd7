/*
 * Pairs a display name with an alignment object for selection lists.
 */
using Bentley.RalmeNo.GeometryModel.SDK;

namespace ORDGeotechnicalTools
{
    public class AlignmentPicker
    {
        public string Name { get; set; }
        public Alignment alignment { get; set; }
    }
}
