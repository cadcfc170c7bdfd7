// Stand-in for DevComponents.DotNetBar.TabsCollection: the tabs of a strip, in order; the first tab added to a strip
// without a selection is selected, and removing the selected tab selects another.
using System.Collections.ObjectModel;

namespace DevComponents.DotNetBar
{
    public class TabsCollection : Collection<TabItem>
    {
        private readonly TabStrip strip;

        internal TabsCollection(TabStrip strip)
        {
            this.strip = strip;
        }

        protected override void InsertItem(int index, TabItem item)
        {
            base.InsertItem(index, item);
            if (item.AttachedControl != null && strip.AutoSelectAttachedControl) item.AttachedControl.Visible = false;
            if (strip.SelectedTab == null) strip.SelectedTab = item;
            strip.Invalidate();
        }

        protected override void RemoveItem(int index)
        {
            TabItem removed = this[index];
            base.RemoveItem(index);
            if (strip.SelectedTab == removed) strip.SelectedTab = Count > 0 ? this[System.Math.Min(index, Count - 1)] : null;
            strip.Invalidate();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            strip.SelectedTab = null;
            strip.Invalidate();
        }
    }
}
