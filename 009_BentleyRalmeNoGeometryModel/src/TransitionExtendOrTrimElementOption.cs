/*
 * None 1 and Back 2 match ElementExtendOrTrimElementOption; here 3 is Ahead and 4 is Both.
 */
namespace Bentley.RalmeNo.GeometryModel
{
    public enum TransitionExtendOrTrimElementOption
    {
        None = 1,
        Back = 2,
        Ahead = 3,
        Both = 4
    }
}
