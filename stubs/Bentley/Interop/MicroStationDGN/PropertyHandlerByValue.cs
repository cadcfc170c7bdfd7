// Stand-in for the host's COM PropertyHandler.SetValue with its value passed by value (COM lets the by-reference argument
// be passed so; 216_Signals does): the by-reference form. An extension, so that Visual Basic callers keep theirs.
namespace Bentley.Interop.MicroStationDGN
{
    public static class PropertyHandlerByValue
    {
        public static void SetValue(this PropertyHandler handler, object Value)
        {
            handler.SetValue(ref Value);
        }
    }
}
