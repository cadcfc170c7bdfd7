// Stand-in for the word processor's COM interface Microsoft.Office.Interop.Word._Application: the members the
// parts call.
namespace Microsoft.Office.Interop.Word
{
    public interface _Application
    {
        bool Visible { get; set; }
        Documents Documents { get; }
        void Quit(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument);
    }
}
