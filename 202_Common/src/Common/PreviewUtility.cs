using Bentley.Interop.MicroStationDGN;
using PlaceBlockGroup;
using System;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using System.Windows.Media.Imaging;

namespace Common
{
    /// <summary>
    /// This preview utility is used to generate a preview of a cell
    /// </summary>
    public class PreviewUtility
    {
        private string CellLibrary { get; set; }

        private string CellName { get; set; }

        /// <summary>
        /// Height of the metafile the cell is drawn into.
        /// </summary>
        private int PreviewHeight { get; set; }

        /// <summary>
        /// Width of the metafile the cell is drawn into.
        /// </summary>
        private int PreviewWidth { get; set; }

        private string Field { get; set; }

        /// <summary>
        /// Gives a square preview of size by size; 600 gives 600 by 600.
        /// </summary>
        public PreviewUtility(string cellLibrary, string cellName, string field, int size = 600)
        {
            CellLibrary = cellLibrary;
            CellName = cellName;
            Field = field;
            PreviewHeight = PreviewWidth = size;
        }

        /// <summary>
        /// Same as the other constructor with a fixed 600 by 600 size.
        /// </summary>
        public PreviewUtility(string cellLibrary, string cellName, string field)
        {
            CellLibrary = cellLibrary;
            CellName = cellName;
            Field = field;
            PreviewHeight = PreviewWidth = 600;
        }

        /// <summary>
        /// Draws the cell into an enhanced metafile of PreviewWidth by PreviewHeight; returns null
        /// when the draw throws, after logging.
        /// </summary>
        private Metafile GetMetafileFromCell(CellElement cell)
        {
            try
            {
                // The handle from DrawToEnhancedMetafile is wrapped with deleteEmf true, so the
                // Metafile owns it and frees it when disposed.
                return new Metafile(new IntPtr(cell.DrawToEnhancedMetafile(PreviewWidth, PreviewHeight, false)), true);
            }
            catch (Exception e)
            {
                LogUtility.LogEx(e);
            }

            return null;
        }

        /// <summary>
        /// Renders the metafile to a BMP in memory and loads it into a WPF BitmapImage.
        /// </summary>
        public System.Windows.Media.Imaging.BitmapImage GetBmpImage(Metafile metafile)
        {
            System.IO.MemoryStream bmpImageAsStream = new System.IO.MemoryStream();

            metafile.Save(bmpImageAsStream, System.Drawing.Imaging.ImageFormat.Bmp);

            System.Windows.Media.Imaging.BitmapImage bitmapImage = new System.Windows.Media.Imaging.BitmapImage();

            bitmapImage.BeginInit();

            // OnLoad makes the image decode the whole stream during EndInit, so the pixels are
            // held in memory.
            bitmapImage.CacheOption = System.Windows.Media.Imaging.BitmapCacheOption.OnLoad;

            // The stream is left at its end by Save; it is rewound so the image loader reads it
            // from the start.
            bmpImageAsStream.Position = 0;
            bitmapImage.StreamSource = bmpImageAsStream;

            bitmapImage.EndInit();

            return bitmapImage;
        }

        /// <summary>
        /// Returns null when the library or cell name is blank, the library file is missing, or any
        /// step throws.
        /// </summary>
        public System.Windows.Media.Imaging.BitmapImage BuildPreview()
        {
            try
            {
                if (string.IsNullOrWhiteSpace(CellLibrary))
                    return null;

                if (string.IsNullOrWhiteSpace(CellName))
                    return null;

                if (!File.Exists(CellLibrary))
                    return null;

                // The library must be attached before CreateCellElement3, which looks the cell up
                // by name in attached libraries.
                Program.microstation.AttachCellLibrary(CellLibrary);

                // The preview cell is created at the origin.
                CellElement preveiwCell = Program.microstation.CreateCellElement3(CellName, Program.microstation.Point3dZero());

                // tag the cell with the field
                preveiwCell = FieldSetters.InsertFieldData(preveiwCell, Field);

                var metafile = GetMetafileFromCell(preveiwCell);

                var bmp = GetBmpImage(metafile);

                return bmp;
            }
            catch (Exception e)
            {
                Program.LogEx(e);
            }

            return null;
        }

        /// <summary>
        /// Creates a generic prveiw for an image
        /// </summary>
        /// <param name="library">Cell Library Path (full path)</param>
        /// <param name="cell">Cell Name (it should be in the cell library)</param>
        /// <returns></returns>
        public static BitmapImage Cell(string library, string cell, string field)
        {
            // Builds a 600 by 600 preview; null comes back for any failure.
            PreviewUtility preview = new PreviewUtility(library, cell, field);

            var image = preview.BuildPreview();

            if (image != null)
            {
                return image;
            }

            return null;
        }
    }
}
