// BuildPreviews: the preview pictures of the sign panel (declared nowhere in 099; written from MainAssembly's and
// OpenAssembly's previews of a panel, an assembly and a post): the cell the placement would draw (a panel's cell, the
// assembly cell BuildSignCells makes, the post's cell), drawn by the host into a metafile, as 216's BuildPreviews
// draws a signal cell. Null when there is nothing to draw or the host cannot draw it.
using System;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Media.Imaging;
using Bentley.Interop.MicroStationDGN;
using Common;

namespace BraviLia
{
    internal static class BuildPreviews
    {
        private const int PreviewSize = 200;

        public static BitmapImage BuildPreview(SignPanel panel)
        {
            if (panel == null || string.IsNullOrWhiteSpace(panel.BlockName))
                return null;
            return BuildPreview(CellCache.GetCellElement(panel));
        }

        public static BitmapImage BuildPreview(SignAssembly assembly)
        {
            if (assembly == null)
                return null;
            return BuildPreview(new BuildSignCells().BuildAssemblyCell(assembly));
        }

        public static BitmapImage BuildPreview(SignPost post)
        {
            if (post == null || string.IsNullOrWhiteSpace(post.BlockName))
                return null;
            return BuildPreview(CellCache.GetCellElement(post));
        }

        private static BitmapImage BuildPreview(CellElement cell)
        {
            if (cell == null)
                return null;
            try
            {
                using (var metafile = new Metafile(new IntPtr(cell.DrawToEnhancedMetafile(PreviewSize, PreviewSize, false)), true))
                using (var stream = new MemoryStream())
                {
                    metafile.Save(stream, ImageFormat.Bmp);
                    stream.Position = 0;
                    var image = new BitmapImage();
                    image.BeginInit();
                    image.CacheOption = BitmapCacheOption.OnLoad;
                    image.StreamSource = stream;
                    image.EndInit();
                    return image;
                }
            }
            catch (Exception ex)
            {
                LogUtility.LogEx(ex);
            }
            return null;
        }
    }
}
