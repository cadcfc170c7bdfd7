/*
 * Renders one cell from a cell library into a WPF BitmapImage. BuildPreview first checks that the
 * library and cell names are not blank. It then attaches the library, falling back to
 * "Signalization.cel" when the cell is not defined there, creates the cell at the zero point and
 * passes it with the stored field string through FieldSetters.InsertFieldData. Finally it draws
 * the cell into an enhanced metafile of the preview size and converts that to a bitmap. Any
 * exception is logged and yields null.
 */
using Bentley.Interop.MicroStationDGN;
using Signals;
using System;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Media.Imaging;

namespace Common
{
    public class PreviewUtility
    {
        private string CellLibrary { get; set; }
        private string CellName { get; set; }

        private int PreviewHeight { get; set; }
        private int PreviewWidth { get; set; }

        private string Field { get; set; }

        /// <summary>
        /// The size sets both the width and the height, so previews are square. A call with three
        /// arguments binds to the overload that has no optional parameter, and both overloads give
        /// 600 × 600.
        /// </summary>
        public PreviewUtility(string cellLibrary, string cellName, string field, int size = 600)
        {
            CellLibrary = cellLibrary;
            CellName = cellName;
            Field = field;


            PreviewHeight = size;
            PreviewWidth = size;
        }

        public PreviewUtility(string cellLibrary, string cellName, string field)
        {
            CellLibrary = cellLibrary;
            CellName = cellName;
            Field = field;

            PreviewHeight = 600;
            PreviewWidth = 600;
        }

        private Metafile GetMetafileFromCell(CellElement cell)
        {
            try
            {
                // The metafile handle is returned as an integer and wrapped in an IntPtr. Passing
                // true lets the Metafile delete that handle when it is disposed.
                var ptrMeta = new IntPtr(cell.DrawToEnhancedMetafile(PreviewWidth, PreviewHeight, false));
                return new Metafile(ptrMeta, true);
            }
            catch (Exception e)
            {
                LogUtility.LogEx(e);

                return null;
            }

        }


        /// <summary>
        /// Saving leaves the stream at its end, so the position is reset to 0 before loading.
        /// OnLoad reads the whole stream during EndInit. If GetMetafileFromCell returned null, the
        /// Save call throws, and BuildPreview's catch returns null instead.
        /// </summary>
        public BitmapImage GetBmpImage(Metafile metafile)
        {
            MemoryStream stream = new MemoryStream();
            metafile.Save(stream, ImageFormat.Bmp);

            var bitmap = new BitmapImage();
            bitmap.BeginInit();
            bitmap.CacheOption = BitmapCacheOption.OnLoad;
            stream.Position = 0;
            bitmap.StreamSource = stream;
            bitmap.EndInit();

            return bitmap;
        }
        private void AttachCellLibrary()
        {


            Program.Microstation.AttachCellLibrary(CellLibrary);
            if (CellLibraryUtility.CellDefinedInLibary(CellName) == false)
                 Program.Microstation.AttachCellLibrary("Signalization.cel", MsdConversionMode.msdConversionModeReferenceFile);

        }

        public BitmapImage BuildPreview()
        {

            

            try
            {
                // A missing or blank library or cell name returns no preview.
                if (string.IsNullOrEmpty(CellLibrary) || string.IsNullOrWhiteSpace(CellLibrary))
                    return null;

                if (string.IsNullOrEmpty(CellName) || string.IsNullOrWhiteSpace(CellName))
                    return null;


                AttachCellLibrary();

                CellElement cellElement =  Program.Microstation.CreateCellElement3(
                   CellName, 
                   Program.Microstation.Point3dZero(),
                   false);

                
                cellElement = FieldSetters.InsertFieldData(cellElement, Field);
                    
                

                var metafile = GetMetafileFromCell(cellElement);

                var bitmap = GetBmpImage(metafile);
                return bitmap;
            }
            catch (Exception e)
            {
                LogUtility.LogEx(e);
                return null;
            }
        }
    }
}
