// Stand-in for iText 7's iText.Kernel.Utils.PdfMerger: appends page ranges of read documents to a document being
// written (through the stand-in's PdfDocument page copy; the merged file is written when that document is closed).
namespace iText.Kernel.Utils
{
    public class PdfMerger
    {
        private readonly iText.Kernel.Pdf.PdfDocument destination;

        public PdfMerger(iText.Kernel.Pdf.PdfDocument destination)
        {
            this.destination = destination;
        }

        /// <summary>Appends pages fromPage..toPage (1-based, inclusive) of the source document.</summary>
        public PdfMerger Merge(iText.Kernel.Pdf.PdfDocument source, int fromPage, int toPage)
        {
            source.CopyPagesTo(fromPage, toPage, destination);
            return this;
        }
    }
}
