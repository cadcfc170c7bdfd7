/*
 * A settable station together with a settable sub-component index and sub-component parameter.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    using Bentley.RalmeNo.Model;
    using Bentley.RalmeNo.Objects;

    public interface IStationPoint
    {
        double Station { get; set; }

        double SubComponentParameter { get; set; }

        int SubComponentIndex { get; set; }
    }
}
