// Stand-in for the word processor's COM interface Microsoft.Office.Interop.Word.Application (its coclass interface).
namespace Microsoft.Office.Interop.Word
{
    public interface Application : _Application
    {
    }
}
