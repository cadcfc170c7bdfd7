// Stand-in for DevComponents.DotNetBar.TabStrip: a strip of tabs. Selecting a tab raises SelectedTabChanging (which
// may cancel) and SelectedTabChanged, and with AutoSelectAttachedControl shows the tab's attached control and hides
// the others'. The tabs are painted as text boxes in a row; a click selects one.
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class TabStrip : Control
    {
        public delegate void SelectedTabChangedEventHandler(object sender, TabStripTabChangedEventArgs e);
        public delegate void SelectedTabChangingEventHandler(object sender, TabStripTabChangingEventArgs e);
        public delegate void UserActionEventHandler(object sender, TabStripActionEventArgs e);

        private readonly TabsCollection tabs;
        private TabItem selected;

        public TabStrip()
        {
            tabs = new TabsCollection(this);
            Height = 24;
        }

        public TabsCollection Tabs { get { return tabs; } }
        public bool AutoSelectAttachedControl { get; set; } = true;
        /// <summary>
        /// TabLayoutType, TabAlignment, Style, CloseButtonVisible and CanReorderTabs are only
        /// stored in this stub. Tabs always sit in one row along the top, with no close buttons or
        /// dragging, unlike DotNetBar, which lays out and draws tabs by these settings.
        /// </summary>
        public eTabLayoutType TabLayoutType { get; set; }
        public eTabStripAlignment TabAlignment { get; set; } = eTabStripAlignment.Top;
        public eTabStripStyle Style { get; set; }
        public Font SelectedTabFont { get; set; }
        public bool CloseButtonVisible { get; set; }
        public bool CloseButtonOnTabsAlwaysDisplayed { get; set; }
        public bool CanReorderTabs { get; set; }
        public bool ShowFocusRectangle { get; set; }

        public event SelectedTabChangedEventHandler SelectedTabChanged;
        public event SelectedTabChangingEventHandler SelectedTabChanging;
        public event UserActionEventHandler TabItemClose;

        public TabItem SelectedTab
        {
            get { return selected; }
            set
            {
                if (value == selected) return;
                TabStripTabChangingEventArgs changing = new TabStripTabChangingEventArgs(selected, value);
                SelectedTabChanging?.Invoke(this, changing);
                if (changing.Cancel) return;
                TabItem old = selected;
                selected = value;
                if (AutoSelectAttachedControl)
                {
                    foreach (TabItem tab in tabs)
                        if (tab.AttachedControl != null) tab.AttachedControl.Visible = tab == selected;
                    selected?.AttachedControl?.BringToFront();
                }
                Invalidate();
                SelectedTabChanged?.Invoke(this, new TabStripTabChangedEventArgs(old, selected));
            }
        }

        public int SelectedTabIndex
        {
            get { return selected == null ? -1 : tabs.IndexOf(selected); }
            set { SelectedTab = value >= 0 && value < tabs.Count ? tabs[value] : null; }
        }

        /// <summary>Asks to close the tab (its close button): TabItemClose may cancel; else the tab is removed.</summary>
        public void CloseTab(TabItem tab)
        {
            TabStripActionEventArgs args = new TabStripActionEventArgs();
            TabItemClose?.Invoke(tab, args);
            if (!args.Cancel) tabs.Remove(tab);
        }

        public void RecalcSize()
        {
            Invalidate();
        }

        /// <summary>
        /// Each tab is a fixed 100-pixel box whatever its text, unlike DotNetBar, which sizes tabs.
        /// Tabs past the strip's width are cut off and cannot be clicked.
        /// </summary>
        private Rectangle TabBounds(int index)
        {
            return new Rectangle(index * 100, 0, 100, Height - 1);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            for (int i = 0; i < tabs.Count; i++)
            {
                if (!tabs[i].Visible) continue;
                Rectangle bounds = TabBounds(i);
                e.Graphics.DrawRectangle(SystemPens.ControlDark, bounds);
                Font font = tabs[i] == selected && SelectedTabFont != null ? SelectedTabFont : Font;
                TextRenderer.DrawText(e.Graphics, tabs[i].Text, font, bounds, ForeColor);
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            for (int i = 0; i < tabs.Count; i++)
                if (TabBounds(i).Contains(e.Location)) { SelectedTab = tabs[i]; break; }
        }
    }
}
