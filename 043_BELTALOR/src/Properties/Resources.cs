// The add-in's resources (ClipPDF.Properties.Resources): the title-bar image mstn, embedded as Properties\mstn.png.
namespace ClipPDF.Properties
{
    internal class Resources
    {
        internal static global::System.Drawing.Bitmap mstn
        {
            get
            {
                using (var stream = typeof(Resources).Assembly.GetManifestResourceStream("ClipPDF.Properties.mstn.png"))
                    return new global::System.Drawing.Bitmap(stream);
            }
        }
    }
}
