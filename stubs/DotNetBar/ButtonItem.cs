// Stand-in for DevComponents.DotNetBar.ButtonItem: a button or menu item of a bar, with an image (its own or by
// index in the bar's image list), image padding, a shortcut text, and the popup of its sub-items (PopupControl, a
// hidden panel until Popup shows it at a point; ClosePopup hides it).
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class ButtonItem : BaseItem
    {
        private Control popupControl;

        public ButtonItem()
        {
        }

        public ButtonItem(string name, string text)
        {
            Name = name;
            Text = text;
        }

        public Image Image { get; set; }
        public int ImageIndex { get; set; } = -1;
        public int ImagePaddingHorizontal { get; set; } = 8;
        public int ImagePaddingVertical { get; set; } = 6;
        public eButtonImageListSelection ImageListSizeSelection { get; set; } = eButtonImageListSelection.NotSet;
        public string AlternateShortCutText { get; set; } = "";
        public ePopupAnimation PopupAnimation { get; set; } = ePopupAnimation.ManagerControlled;

        /// <summary>The panel the open sub-items show in.</summary>
        public Control PopupControl
        {
            get
            {
                if (popupControl == null) popupControl = new Panel { Visible = false };
                return popupControl;
            }
        }

        /// <summary>Opens the sub-items at the point (screen co-ordinates) unless PopupOpen cancels.</summary>
        public void Popup(int x, int y)
        {
            Expanded = true;
            if (!Expanded) return;
            PopupControl.Location = new Point(x, y);
            PopupControl.Visible = true;
        }

        public void ClosePopup()
        {
            if (popupControl != null) popupControl.Visible = false;
            Expanded = false;
        }
    }
}
