/*
 * Declares a callback type that receives one alignment object.
 */
namespace Signals.Draw
{
    public delegate void AlignmentSelected(Bentley.RalmeNo.GeometryModel.SDK.Alignment x);
}
