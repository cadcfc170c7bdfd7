// Stand-in for iTextSharp.text.pdf.PdfReader (iTextSharp is not served in a version with the API the parts call).
// Written from its callers: opens an existing PDF file (through PDFsharp) so that PdfCopy can take its pages.
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;

namespace iTextSharp.text.pdf
{
    public class PdfReader
    {
        internal PdfDocument Source;

        public PdfReader(string filename)
        {
            Source = PdfSharp.Pdf.IO.PdfReader.Open(filename, PdfDocumentOpenMode.Import);
        }

        public void Close()
        {
            if (Source != null)
            {
                Source.Dispose();
                Source = null;
            }
        }
    }
}
