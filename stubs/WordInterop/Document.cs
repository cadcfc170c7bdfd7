// Stand-in for the word processor's COM interface Microsoft.Office.Interop.Word.Document: save-as and close.
namespace Microsoft.Office.Interop.Word
{
    public interface Document
    {
        /// <summary>
        /// Unlike in the Word interop assembly, none of these parameters is optional.
        /// </summary>
        void SaveAs(ref object FileName, ref object FileFormat, ref object LockComments, ref object Password,
            ref object AddToRecentFiles, ref object WritePassword, ref object ReadOnlyRecommended,
            ref object EmbedTrueTypeFonts, ref object SaveNativePictureFormat, ref object SaveFormsData,
            ref object SaveAsAOCELetter, ref object Encoding, ref object InsertLineBreaks, ref object AllowSubstitutions,
            ref object LineEnding, ref object AddBiDiMarks);
        void Close(ref object SaveChanges, ref object OriginalFormat, ref object RouteDocument);
    }
}
