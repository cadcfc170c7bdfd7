// Stand-in for the word processor's enumeration Microsoft.Office.Interop.Word.WdSaveFormat: the value the parts use.
namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveFormat
    {
        wdFormatXMLDocument = 12
    }
}
