// The add-in's resource class (QuataNex.Properties.Resources): the button pictures the form's designer reads
// (blank placeholders in Resources.resx).
namespace QuataNex.Properties
{
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("QuataNex.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap arrow_left => (global::System.Drawing.Bitmap)ResourceManager.GetObject("arrow_left");
        internal static global::System.Drawing.Bitmap arrow_right => (global::System.Drawing.Bitmap)ResourceManager.GetObject("arrow_right");
        internal static global::System.Drawing.Bitmap close => (global::System.Drawing.Bitmap)ResourceManager.GetObject("close");
        internal static global::System.Drawing.Bitmap import_data => (global::System.Drawing.Bitmap)ResourceManager.GetObject("import_data");
        internal static global::System.Drawing.Bitmap save => (global::System.Drawing.Bitmap)ResourceManager.GetObject("save");
    }
}
