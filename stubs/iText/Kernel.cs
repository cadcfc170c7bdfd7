// Stand-in for iText 7's iText.Kernel (PdfWriter, PdfReader, PdfDocument, PdfOutline, page sizes,
// fonts, explicit destinations): the members the parts call. Pages are copied and bookmarks written
// through iTextSharp.LGPLv2.Core, so the output is a real PDF.
using System;
using System.Collections.Generic;
using System.IO;
using ITS = iTextSharp.text;
using ITSPdf = iTextSharp.text.pdf;

namespace iText.Kernel.Geom
{
    /// <summary>A page size in points.</summary>
    public class PageSize
    {
        public static readonly PageSize LETTER = new PageSize(612, 792);
        /// <summary>Ledger: 17 x 11 inches, landscape.</summary>
        public static readonly PageSize LEDGER = new PageSize(1224, 792);

        public PageSize(float width, float height)
        {
            Width = width;
            Height = height;
        }

        public float Width { get; }
        public float Height { get; }

        internal ITS.Rectangle ToRectangle() => new ITS.Rectangle(Width, Height);
    }
}

namespace iText.Kernel.Pdf
{
    /// <summary>Where a document is written: a file path.</summary>
    public class PdfWriter
    {
        public PdfWriter(string filename)
        {
            FilePath = filename;
            // Created (or emptied) at once, as a file writer does.
            File.WriteAllBytes(filename, new byte[0]);
        }

        internal string FilePath { get; }
    }

    /// <summary>A document read from a file.</summary>
    public class PdfReader
    {
        public PdfReader(string filename)
        {
            Bytes = File.ReadAllBytes(filename);
        }

        internal byte[] Bytes { get; }
    }

    /// <summary>
    /// A PDF document: either read (a PdfReader's pages) or being written (pages copied in, a
    /// layout Document's content and bookmarks, all written out on Close).
    /// </summary>
    public class PdfDocument : IDisposable
    {
        private readonly PdfWriter writer;
        private readonly PdfReader reader;
        private readonly List<KeyValuePair<byte[], int>> copiedPages = new List<KeyValuePair<byte[], int>>();
        private PdfOutline outlines;
        private bool closed;

        public PdfDocument(PdfWriter writer)
        {
            this.writer = writer;
        }

        public PdfDocument(PdfReader reader)
        {
            this.reader = reader;
        }

        /// <summary>Set by a layout Document that renders this document's content itself.</summary>
        internal Action<Stream> LayoutRenderer { get; set; }

        internal string OutputPath => writer?.FilePath;

        /// <summary>The page with the given 1-based number.</summary>
        public PdfPage GetPage(int pageNum)
        {
            if (pageNum < 1 || pageNum > GetNumberOfPages())
                throw new ArgumentOutOfRangeException(nameof(pageNum));
            return new PdfPage(pageNum);
        }

        public int GetNumberOfPages()
        {
            if (reader != null)
            {
                var r = new ITSPdf.PdfReader(reader.Bytes);
                int n = r.NumberOfPages;
                r.Close();
                return n;
            }
            return copiedPages.Count;
        }

        public void InitializeOutlines()
        {
            if (outlines == null)
                outlines = new PdfOutline(null);
        }

        public PdfOutline GetOutlines(bool updateOutlines)
        {
            InitializeOutlines();
            return outlines;
        }

        /// <summary>Copies pages pageFrom..pageTo (1-based, inclusive) to the end of toDocument.</summary>
        public IList<object> CopyPagesTo(int pageFrom, int pageTo, PdfDocument toDocument)
        {
            if (reader == null)
                throw new InvalidOperationException("Pages can only be copied from a document that was read.");
            if (toDocument.writer == null)
                throw new InvalidOperationException("Pages can only be copied to a document that is written.");
            int count = GetNumberOfPages();
            if (pageFrom < 1 || pageTo > count || pageFrom > pageTo)
                throw new ArgumentOutOfRangeException(nameof(pageFrom), $"Pages {pageFrom}-{pageTo} are outside 1-{count}.");
            var copied = new List<object>();
            for (int i = pageFrom; i <= pageTo; i++)
            {
                toDocument.copiedPages.Add(new KeyValuePair<byte[], int>(reader.Bytes, i));
                copied.Add(i);
            }
            return copied;
        }

        /// <summary>Closes the document (as Close).</summary>
        public void Dispose()
        {
            Close();
        }

        public void Close()
        {
            if (closed)
                return;
            closed = true;
            if (writer == null)
                return;

            using (var fs = new FileStream(writer.FilePath, FileMode.Create))
            {
                if (LayoutRenderer != null)
                {
                    LayoutRenderer(fs);
                    return;
                }
                WriteCopiedPages(fs);
            }
        }

        private void WriteCopiedPages(Stream fs)
        {
            var document = new ITS.Document();
            var copy = new ITSPdf.PdfCopy(document, fs);
            document.Open();
            var readers = new Dictionary<byte[], ITSPdf.PdfReader>();
            foreach (var page in copiedPages)
            {
                if (!readers.TryGetValue(page.Key, out ITSPdf.PdfReader r))
                {
                    r = new ITSPdf.PdfReader(page.Key);
                    readers.Add(page.Key, r);
                }
                copy.AddPage(copy.GetImportedPage(r, page.Value));
            }
            if (copiedPages.Count == 0)
                throw new InvalidOperationException("The document has no pages.");
            if (outlines != null && outlines.Children.Count > 0)
            {
                var bookmarks = new List<System.util.INullValueDictionary<string, object>>();
                foreach (var child in outlines.Children)
                {
                    var map = new System.util.NullValueDictionary<string, object>();
                    map["Title"] = child.Title;
                    if (child.Destination != null)
                    {
                        // A remote destination names a page of another file, which no bookmark here gives.
                        map["Action"] = child.Destination.Remote ? "GoToR" : "GoTo";
                        map["Page"] = child.Destination.PageNumber + " Fit";
                    }
                    bookmarks.Add(map);
                }
                copy.Outlines = bookmarks;
            }
            document.Close();
            foreach (var r in readers.Values)
                r.Close();
        }
    }

    /// <summary>A page of a document.</summary>
    public class PdfPage
    {
        internal PdfPage(int pageNumber)
        {
            PageNumber = pageNumber;
        }

        internal int PageNumber { get; }
    }

    /// <summary>A bookmark; the root holds the top-level bookmarks.</summary>
    public class PdfOutline
    {
        internal PdfOutline(string title)
        {
            Title = title;
        }

        internal string Title { get; }
        internal List<PdfOutline> Children { get; } = new List<PdfOutline>();
        internal Navigation.PdfDestination Destination { get; private set; }

        public PdfOutline AddOutline(string title)
        {
            var outline = new PdfOutline(title);
            Children.Add(outline);
            return outline;
        }

        public void AddDestination(Navigation.PdfDestination destination)
        {
            Destination = destination;
        }
    }
}

namespace iText.Kernel.Pdf.Navigation
{
    /// <summary>A destination showing a whole page.</summary>
    public abstract class PdfDestination
    {
        internal PdfDestination(int pageNumber, bool remote)
        {
            PageNumber = pageNumber;
            Remote = remote;
        }

        internal int PageNumber { get; }
        internal bool Remote { get; }
    }

    /// <summary>A destination in another document, given by page number.</summary>
    public class PdfExplicitRemoteGoToDestination : PdfDestination
    {
        private PdfExplicitRemoteGoToDestination(int pageNumber) : base(pageNumber, true)
        {
        }

        public static PdfExplicitRemoteGoToDestination CreateFit(int pageNum) => new PdfExplicitRemoteGoToDestination(pageNum);
    }

    /// <summary>A destination in this document, given by its page.</summary>
    public class PdfExplicitDestination : PdfDestination
    {
        private PdfExplicitDestination(int pageNumber) : base(pageNumber, false)
        {
        }

        public static PdfExplicitDestination CreateFit(PdfPage page) => new PdfExplicitDestination(page.PageNumber);
    }
}

namespace iText.IO.Font.Constants
{
    /// <summary>Names of the standard Type 1 fonts.</summary>
    public static class StandardFonts
    {
        public const string HELVETICA = "Helvetica";
        public const string HELVETICA_BOLD = "Helvetica-Bold";
    }
}

namespace iText.Kernel.Font
{
    /// <summary>A font for layout text.</summary>
    public class PdfFont
    {
        internal PdfFont(ITSPdf.BaseFont baseFont)
        {
            BaseFont = baseFont;
        }

        internal ITSPdf.BaseFont BaseFont { get; }
    }

    public static class PdfFontFactory
    {
        public static PdfFont CreateFont(string fontProgram)
        {
            return new PdfFont(ITSPdf.BaseFont.CreateFont(fontProgram, ITSPdf.BaseFont.CP1252, ITSPdf.BaseFont.NOT_EMBEDDED));
        }
    }
}
