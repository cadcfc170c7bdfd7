// Stand-in for the host's context menu helper (Bentley.ECObjects.UI.ContextMenuUtils): adds one menu item a collected entry
// (its text; choosing it executes the entry).
using System.Windows.Forms;

namespace Bentley.ECObjects.UI
{
    public static class ContextMenuUtils
    {
        public static void CreateCollectedMenuEntries(ContextMenuEntryArray entries, Menu.MenuItemCollection menuItems)
        {
            foreach (IECContextMenuEntry entry in entries)
            {
                IECContextMenuEntry chosen = entry;
                menuItems.Add(new MenuItem(entry.Text, (s, e) => chosen.Execute()));
            }
        }
    }
}
