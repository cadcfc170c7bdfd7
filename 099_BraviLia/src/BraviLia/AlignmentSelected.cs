/*
 * Callback signature that hands a selected Alignment to its subscriber.
 */
using Bentley.RalmeNo.GeometryModel.SDK;

namespace BraviLia
{
    public delegate void AlignmentSelected(Alignment x);
}
