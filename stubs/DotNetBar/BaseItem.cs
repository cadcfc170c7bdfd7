// Stand-in for DevComponents.DotNetBar.BaseItem: an item of a bar or menu: name, text, tag, tool tip, visibility,
// sub-items, parent, focus and expansion; Click (RaiseClick raises it as a user's click does), mouse events, and the
// popup of its sub-items (PopupOpen may cancel it; Popup shows them, ClosePopup hides them).
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class BaseItem : Component
    {
        private readonly SubItemsCollection subItems;
        private bool expanded;

        public BaseItem()
        {
            subItems = new SubItemsCollection(this, null);
        }

        public string Name { get; set; } = "";
        public string GlobalName { get; set; } = "";
        public virtual string Text { get; set; } = "";
        public object Tag { get; set; }
        public string Tooltip { get; set; } = "";
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public bool BeginGroup { get; set; }
        public bool CanCustomize { get; set; } = true;
        public bool Stretch { get; set; }
        public bool AutoExpand { get; set; }
        public bool ShowSubItems { get; set; } = true;
        public Size Size { get; set; } = new Size(23, 22);
        public SubItemsCollection SubItems { get { return subItems; } }
        public BaseItem Parent { get; internal set; }
        internal Bar ContainerBar { get; set; }
        public bool Focused { get; private set; }

        /// <summary>True for an item directly on a menu bar.</summary>
        public bool IsOnMenuBar
        {
            get { return Parent == null && ContainerBar != null && ContainerBar.MenuBar; }
        }

        /// <summary>The item's sub-items are open (shown) or not.</summary>
        public bool Expanded
        {
            get { return expanded; }
            set
            {
                if (value && !expanded)
                {
                    PopupOpenEventArgs args = new PopupOpenEventArgs();
                    PopupOpen?.Invoke(this, args);
                    ContainerBar?.RaisePopupOpen(this, args);
                    if (args.Cancel) return;
                }
                expanded = value;
            }
        }

        public event EventHandler Click;
        public event EventHandler MouseEnter;
        public event MouseEventHandler MouseMove;
        public event MouseEventHandler MouseUp;
        public event DotNetBarManager.PopupOpenEventHandler PopupOpen;

        public void Focus()
        {
            if (Parent != null)
                foreach (BaseItem sibling in Parent.SubItems) sibling.Focused = false;
            Focused = true;
        }

        /// <summary>Raises Click as a user's click on the item does.</summary>
        public void RaiseClick()
        {
            if (Enabled) Click?.Invoke(this, EventArgs.Empty);
        }

        internal void RaiseMouseEnter() { MouseEnter?.Invoke(this, EventArgs.Empty); }
        internal void RaiseMouseMove(MouseEventArgs e) { MouseMove?.Invoke(this, e); }
        internal void RaiseMouseUp(MouseEventArgs e) { MouseUp?.Invoke(this, e); }
    }
}
