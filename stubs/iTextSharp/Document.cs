// Stand-in for iTextSharp.text.Document (iTextSharp is not served in a version with the API the parts call).
// Written from its callers: a document that a PdfCopy writes into. Open starts it, Close writes the pages
// gathered so far to the copy's stream (through PDFsharp) and ends it.
namespace iTextSharp.text
{
    public class Document
    {
        internal iTextSharp.text.pdf.PdfCopy Writer;
        private bool open;

        internal bool IsOpen()
        {
            return open;
        }

        public virtual void Open()
        {
            open = true;
        }

        public virtual void Close()
        {
            if (!open)
                return;
            open = false;
            if (Writer != null)
                Writer.Close();
        }
    }
}
