// Test-side stand-ins for the two WPF types 102_TalleRio's ElviRio.cs names, which Mono lacks: BitmapImage (EndInit
// reads the image file the UriSource names, and throws when it is missing, as WPF does) and Orientation.
using System;
using System.IO;

namespace System.Windows.Media.Imaging
{
    public class BitmapImage
    {
        public Uri UriSource { get; set; }
        public byte[] Bytes { get; private set; }
        public void BeginInit() { }
        public void EndInit()
        {
            if (UriSource == null) throw new InvalidOperationException("Property 'UriSource' or property 'StreamSource' must be set.");
            Bytes = File.ReadAllBytes(UriSource.LocalPath);
        }
    }
}

namespace System.Windows.Controls
{
    public enum Orientation { Horizontal, Vertical }
}
