/*
 * Hands out the part's images and one icon by name from this assembly's embedded resources,
 * through one ResourceManager that is built the first time any property is read and then reused.
 * Every property looks its entry up again on each read, in the current UI culture. A name with no
 * entry gives null, and an entry of the wrong type throws on the cast.
 */
namespace Bentley.RalmeNo.Objects.Presentation
{
    using System.Drawing;

    /// <summary>
    /// The part's images (the navigator's tree and toolbar images, the civil element menu icon), read from
    /// Resources.resx: written here with the names the files read; the images are blank placeholders.
    /// </summary>
    internal static class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        /// <summary>
        /// Built on first read and kept in resourceMan. Two first reads on separate threads can
        /// each build a manager; whichever one is kept reads the same resources.
        /// </summary>
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    // The base name must equal the embedded resource's full name, namespace plus
                    // Resources. If it does not, nothing fails here; GetObject throws
                    // MissingManifestResourceException later.
                    resourceMan = new global::System.Resources.ResourceManager("Bentley.RalmeNo.Objects.Presentation.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Used by every Bitmap property; a null from GetObject casts to a null Bitmap rather than
        /// throwing.
        /// </summary>
        private static Bitmap Image(string name)
        {
            return (Bitmap)ResourceManager.GetObject(name);
        }

        /// <summary>
        /// Cast straight to Icon rather than through Image, because this entry holds an icon.
        /// </summary>
        internal static Icon CivilElementMenu { get { return (Icon)ResourceManager.GetObject("CivilElementMenu"); } }
        internal static Bitmap Blank { get { return Image("Blank"); } }
        internal static Bitmap Class { get { return Image("Class"); } }
        internal static Bitmap Backward { get { return Image("Backward"); } }
        internal static Bitmap Forward { get { return Image("Forward"); } }
        internal static Bitmap Refresh { get { return Image("Refresh"); } }
        internal static Bitmap JustTree { get { return Image("JustTree"); } }
        internal static Bitmap Horizontal { get { return Image("Horizontal"); } }
        internal static Bitmap Vertical { get { return Image("Vertical"); } }
        internal static Bitmap EC { get { return Image("EC"); } }
        internal static Bitmap Presentation { get { return Image("Presentation"); } }
        internal static Bitmap Dump { get { return Image("Dump"); } }
        internal static Bitmap HideKey { get { return Image("HideKey"); } }
        internal static Bitmap ShowKey { get { return Image("ShowKey"); } }
        internal static Bitmap HideImages { get { return Image("HideImages"); } }
        internal static Bitmap ShowImages { get { return Image("ShowImages"); } }
        internal static Bitmap ZoomOff { get { return Image("ZoomOff"); } }
        internal static Bitmap ZoomOn { get { return Image("ZoomOn"); } }
        internal static Bitmap SelectTree { get { return Image("SelectTree"); } }
        internal static Bitmap SelectGeometry { get { return Image("SelectGeometry"); } }
        internal static Bitmap Save { get { return Image("Save"); } }
        internal static Bitmap Delete { get { return Image("Delete"); } }
        internal static Bitmap Find { get { return Image("Find"); } }
        internal static Bitmap HideChecking { get { return Image("HideChecking"); } }
        internal static Bitmap ShowChecking { get { return Image("ShowChecking"); } }
        /// <summary>
        /// Lookups are case-sensitive, so each string here must match its entry's name exactly, and
        /// renaming an entry means changing its string too.
        /// </summary>
        internal static Bitmap RepairRelationships { get { return Image("RepairRelationships"); } }
        internal static Bitmap RepairByTree { get { return Image("RepairByTree"); } }
    }
}
