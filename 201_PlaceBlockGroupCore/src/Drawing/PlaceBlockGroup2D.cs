using System.Windows.Forms;

namespace PlaceBlockGroupCore.Drawing
{
    /// <summary>
    /// The 2D placement (Drawing/PlaceBlockGroup2D.Placement.cs): the window placement runs over.
    /// </summary>
    public static partial class PlaceBlockGroup2D
    {
        public static IWin32Window Owner { get; private set; }

        public static void Init(IWin32Window owner)
        {
            Owner = owner;
        }
    }
}
