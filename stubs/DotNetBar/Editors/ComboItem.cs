// Stand-in for DevComponents.Editors.ComboItem: an item of a ComboBoxEx (text, image index, tag); it shows as its text.
namespace DevComponents.Editors
{
    public class ComboItem
    {
        public string Text { get; set; } = "";
        public int ImageIndex { get; set; } = -1;
        public object Tag { get; set; }

        public override string ToString()
        {
            return Text;
        }
    }
}
