// Stand-in for the word processor's enumeration Microsoft.Office.Interop.Word.WdSaveOptions: the value the parts use.
namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveOptions
    {
        wdDoNotSaveChanges = 0
    }
}
