// Stand-in for DevComponents.DotNetBar.Bar: a tool or menu bar of items. The visible items are laid out in a row (each
// its Size wide), painted as their image or text on the colour scheme's dock-site colour; a mouse-up on an item raises
// its MouseUp and, with the left button, opens its sub-items (an item with sub-items) or raises its Click. The docking,
// customizing and layout-saving options are kept.
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class Bar : Control, System.ComponentModel.ISupportInitialize
    {
        private readonly SubItemsCollection items;

        public Bar()
        {
            items = new SubItemsCollection(null, this);
            ColorScheme.Refreshed += (s, e) => Invalidate();
            Height = 25;
        }

        public SubItemsCollection Items { get { return items; } }
        public ColorScheme ColorScheme { get; } = new ColorScheme();
        public eDotNetBarStyle Style { get; set; } = eDotNetBarStyle.Office2003;
        public eBarType BarType { get; set; } = eBarType.Toolbar;
        public bool MenuBar { get; set; }
        public ImageList Images { get; set; }
        public eDockSide DockSide { get; set; } = eDockSide.None;
        public int DockLine { get; set; }
        public eGrabHandleStyle GrabHandleStyle { get; set; } = eGrabHandleStyle.None;
        public bool Stretch { get; set; }
        public bool RoundCorners { get; set; } = true;
        public int PaddingLeft { get; set; }
        public int PaddingTop { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingBottom { get; set; }
        public bool CanUndock { get; set; } = true;
        public bool CanDockLeft { get; set; } = true;
        public bool CanDockRight { get; set; } = true;
        public bool CanDockTop { get; set; } = true;
        public bool CanDockBottom { get; set; } = true;
        public bool CanDockTab { get; set; } = true;
        public bool CanCustomize { get; set; } = true;
        public bool CanAutoHide { get; set; } = true;
        public bool CanReorderTabs { get; set; } = true;
        public int AutoHideAnimationTime { get; set; }
        public bool AutoCreateCaptionMenu { get; set; } = true;
        public bool TabNavigation { get; set; }
        public bool SaveLayoutChanges { get; set; } = true;

        public event DotNetBarManager.PopupOpenEventHandler PopupOpen;

        internal void RaisePopupOpen(BaseItem item, PopupOpenEventArgs args)
        {
            PopupOpen?.Invoke(item, args);
        }

        /// <summary>Lays the items out again and repaints.</summary>
        public void RecalcLayout()
        {
            // In this stub RecalcLayout only repaints and computes no layout, so items stay where
            // ItemBounds puts them, side by side from PaddingLeft; the DotNetBar Bar works out its
            // items' positions and sizes again here.
            Invalidate();
        }

        /// <summary>
        /// Only repaints in this stub: the bar keeps the 25-pixel height set in the constructor,
        /// where the DotNetBar Bar works out its own size from its items.
        /// </summary>
        public void RecalcSize()
        {
            Invalidate();
        }

        private Rectangle ItemBounds(BaseItem target)
        {
            int x = PaddingLeft;
            foreach (BaseItem item in items)
            {
                if (!item.Visible) continue;
                if (item == target) return new Rectangle(x, PaddingTop, item.Size.Width, item.Size.Height);
                x += item.Size.Width;
            }
            return Rectangle.Empty;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (Brush back = new SolidBrush(ColorScheme.DockSiteBackColor)) e.Graphics.FillRectangle(back, ClientRectangle);
            foreach (BaseItem item in items)
            {
                if (!item.Visible) continue;
                Rectangle bounds = ItemBounds(item);
                ButtonItem button = item as ButtonItem;
                Image image = button?.Image;
                if (image == null && button != null && Images != null && button.ImageIndex >= 0 && button.ImageIndex < Images.Images.Count)
                    image = Images.Images[button.ImageIndex];
                if (image != null) e.Graphics.DrawImage(image, bounds.X + 2, bounds.Y + 2);
                else TextRenderer.DrawText(e.Graphics, item.Text, Font, bounds, ForeColor);
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            foreach (BaseItem item in items)
            {
                if (!item.Visible || !ItemBounds(item).Contains(e.Location)) continue;
                item.RaiseMouseUp(e);
                if (e.Button == MouseButtons.Left)
                {
                    if (item.SubItems.Count > 0 && item.ShowSubItems) item.Expanded = !item.Expanded;
                    else item.RaiseClick();
                }
                break;
            }
        }
    
        /// <summary>The designer's initialization brackets (nothing is deferred).</summary>
        public void BeginInit()
        {
        }

        public void EndInit()
        {
            Invalidate();
        }
    }
}
