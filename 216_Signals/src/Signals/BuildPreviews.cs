/*
 * Renders a cell from a library into a square bitmap for preview. BuildPreview attaches the
 * library, creates the cell at the origin, fills its data field with the given text, draws it into
 * an enhanced metafile, and converts that to a WPF BitmapImage through an in-memory BMP. Failures
 * inside BuildPreview are logged and yield null.
 */
using System;
using Bentley.Interop.MicroStationDGN;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Media.Imaging;

namespace Signals
{
    public class BuildPreviews
    {
        string CellLibrary { get; set; }

        string CellName { get; set; }
        int PreviewHeight { get; set; }

        int PreviewWidth { get; set; }

        string Field { get; set; }

        public BuildPreviews(string cellLibrary, string cellName, string field, int size)
        {
            CellLibrary = cellLibrary;
            CellName = cellName;
            Field = field;
            PreviewHeight = size;
            PreviewWidth = size;
        }

        private Metafile GetMetafileFromCell(CellElement cellElement)
        {
            try
            {
                // DrawToEnhancedMetafile returns a native handle; the Metafile built with true
                // takes ownership of it and deletes it when disposed.
                IntPtr metaIntPtr = new IntPtr(cellElement.DrawToEnhancedMetafile(PreviewWidth, PreviewHeight, false));
                return new Metafile(metaIntPtr, true);
            }
            catch (Exception e)
            {
                Common.LogUtility.LogEx(e);
            }
            return null;
        }

        /// <summary>
        /// Falls back to Signalization.cel when the requested library does not define the cell, as
        /// reported by CellLibraryUtility.
        /// </summary>
        private void AttachCellLibrary()
        {
            Program.Microstation.AttachCellLibrary(CellLibrary, MsdConversionMode.msdConversionModePrompt);
            if(!CellLibraryUtility.CellDefinedInLibary(CellName))
                Program.Microstation.AttachCellLibrary("Signalization.cel", MsdConversionMode.msdConversionModeAlways);
        }

        public BitmapImage BuildPreview()
        {
            try
            {
                // Blank or whitespace library and cell names return null before MicroStation is
                // touched.
                if (string.IsNullOrEmpty(CellLibrary) || string.IsNullOrWhiteSpace(CellLibrary))
                    return null;

                if (string.IsNullOrEmpty(CellName) || string.IsNullOrWhiteSpace(CellName))
                    return null;

                AttachCellLibrary();
                CellElement cellElement = Program.Microstation.CreateCellElement3(CellName, Program.Microstation.Point3dZero(), false);
                cellElement = FieldSetters.InsertFieldData(cellElement, Field);
                Metafile metafile = GetMetafileFromCell(cellElement);
                // If no metafile was produced, GetBmpImage throws on the null, and the catch below
                // logs it and returns null.
                return GetBmpImage(metafile);
            }
            catch (Exception e)
            {
                Common.LogUtility.LogEx(e);
            }
            return null;
        }

        /// <summary>
        /// Rewinding is needed because Save leaves the stream at its end; OnLoad makes the image
        /// read all bytes during EndInit.
        /// </summary>
        public BitmapImage GetBmpImage(Metafile metafile)
        {
            MemoryStream memoryStream = new MemoryStream();
            metafile.Save(memoryStream, ImageFormat.Bmp);
            BitmapImage bitmapImage = new BitmapImage();
            bitmapImage.BeginInit();
            bitmapImage.CacheOption = BitmapCacheOption.OnLoad;
            memoryStream.Position = 0;
            bitmapImage.StreamSource = memoryStream;
            bitmapImage.EndInit();
            return bitmapImage;
        }
    }
}
