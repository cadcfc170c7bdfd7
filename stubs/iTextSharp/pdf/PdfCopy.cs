// Stand-in for iTextSharp.text.pdf.PdfCopy (iTextSharp is not served in a version with the API the parts call).
// Written from its callers: binds a Document to an output stream; AddDocument appends every page of a
// PdfReader; closing the Document writes the merged PDF (through PDFsharp) to the stream.
using System.IO;
using PdfSharp.Pdf;

namespace iTextSharp.text.pdf
{
    public class PdfCopy
    {
        private readonly Document document;
        private readonly Stream outputStream;
        private readonly PdfDocument merged = new PdfDocument();

        public PdfCopy(Document document, Stream os)
        {
            this.document = document;
            this.outputStream = os;
            document.Writer = this;
        }

        public void AddDocument(PdfReader reader)
        {
            if (!document.IsOpen())
                throw new IOException("The document is not open.");
            foreach (PdfPage page in reader.Source.Pages)
                merged.AddPage(page);
        }

        internal void Close()
        {
            if (merged.PageCount == 0)
                throw new IOException("The document has no pages.");
            merged.Save(outputStream, false);
        }
    }
}
