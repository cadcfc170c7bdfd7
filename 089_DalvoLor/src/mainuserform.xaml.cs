/*
 * WPF panel for choosing a conduit pay item and starting the drawing command. Its combo box is
 * filled from the pay item history in Program.settings, most recent first. Choosing an item in the
 * pay item database window moves that item to the front of the history and saves it. The draw
 * button looks the selected text up in the history, stores the match in Program.conduit and then
 * installs the drawing command.
 */
using System;
using System.Windows;
using System.Windows.Controls; // UserControl
using System.Windows.Media; // VisualTreeHelper
using System.Windows.Forms;
using System.Collections.Generic;
using Bentley.DgnPlatformNET.Elements;
using Bentley.GeometryNET;
using Bentley.DgnPlatformNET;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.MstnPlatformNET;
using Bentley.Interop.MicroStationDGN;
using View = Bentley.Interop.MicroStationDGN.View;
namespace DalvoLor
{
    /// <summary>
    /// Interaction logic for mainuserform.xaml
    /// </summary>
    public partial class mainuserform : System.Windows.Controls.UserControl
    {
        
        public mainuserform()
        {
            InitializeComponent();
            // Settings are created on first use, then saved and reloaded before the history is
            // read, the same order used after a new selection.
            if (Program.settings==null) Program.InitSettings();
            Program.settings.SaveSettings();
            Program.settings.LoadSettings();
            ComboboxConduit.Items.Clear();
            foreach (Conduits mark in Program.settings.ConduitPayItemHistory)
                ComboboxConduit.Items.Add(mark);
            // Index 0 is the most recent entry, because UpdateHistory always puts the newest item
            // first.
            if (ComboboxConduit.Items.Count > 0) ComboboxConduit.SelectedIndex = 0;
        }

        private void DrawConduit_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                if (ComboboxConduit.Items.Count == 0) { Program.microstation.MessageCenter.AddMessage("Select pay item and try again.", "", MsdMessageCenterPriority.Warning, true); return; }
                if (ComboboxConduit.Text.Trim().Length == 0) { Program.microstation.MessageCenter.AddMessage("Select pay item and try again.", "", MsdMessageCenterPriority.Warning, true); return; }
                // If no history entry's PayitemDisplay equals the combo text, Program.conduit
                // becomes null and PayItemItemTypes.Create later returns false.
                Program.conduit = Conduits.GetPavementMarkingFromName(Program.settings.ConduitPayItemHistory, ComboboxConduit.Text);

                DrawConduitLines.InstallNewInstance();
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }
        }
        public enum ElementType { linecomplex, linestring, line, arc };
        public enum HistoryType { conduits };
        private void ButtonSelectPayItem_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                PayItemDatabaseWindow win = new PayItemDatabaseWindow();
                win.ShowDialog();
                // A cancelled dialog leaves the history and the combo box unchanged.
                if (win.DialogResult == true)
                {
                    //Add PM to history
                    Conduits pm = new Conduits(win.SelectedPayItem2);
                    AddConduitsHistory(HistoryType.conduits, pm);
                    //save this to settings
                    Program.settings.SaveSettings();
                    Program.settings.LoadSettings();
                    UpdatPayItemDropdown(pm);
                }
            }
            catch (Exception ex)
            {
                Program.LogEx(ex);
            }

        }

        /// <summary>
        /// Rebuilds the list from the reloaded history and selects index 0, where UpdateHistory put
        /// the new item.
        /// </summary>
        private void UpdatPayItemDropdown(Conduits selectedPM)
        {
            ComboboxConduit.Items.Clear();
            foreach (Conduits mark in Program.settings.ConduitPayItemHistory)
                ComboboxConduit.Items.Add(mark);
            if (ComboboxConduit.Items.Count > 0) ComboboxConduit.SelectedIndex = 0;
        }

        public static void AddConduitsHistory(HistoryType historytype,Conduits pm)
        {
            // Initializes settings if needed so the history list exists; history types other than
            // conduits are ignored.
            if (Program.settings == null) Program.InitSettings();
            switch (historytype)
            {
                case HistoryType.conduits:
                    UpdateHistory(Program.settings.ConduitPayItemHistory, pm);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Keeps a most-recent-first list capped at 10. An entry with the same PayitemDisplay is
        /// removed and pm is inserted at the front, so [A, B, C] with pm matching B becomes [pm, A,
        /// C]. A match at index 0 is replaced in place.
        /// </summary>
        static void UpdateHistory(List<Conduits> history, Conduits pm)
        {
            if (history.Count > 0)
            {
                foreach (Conduits pmrkpm in history)
                {
                    if (pmrkpm.PayitemDisplay.Equals(pm.PayitemDisplay))
                    {
                        int index = history.IndexOf(pmrkpm);
                        if (index > 0)
                        {
                            history.RemoveAt(index);
                            if (index > 0) index--;
                            history.Insert(0, pm);
                        }
                        else
                        {
                            history.RemoveAt(index);
                            history.Insert(index, pm);
                        }
                        // Returning straight after the change leaves the foreach, which would
                        // throw if it went on over the modified list.
                        return;
                    }
                }
                // The oldest entry is dropped only when the count is exactly 10, so the list stays
                // at 10.
                if (history.Count == 10)
                {
                    history.RemoveAt(history.Count - 1);
                    history.Insert(0, pm);
                }
                else
                {
                    history.Insert(0, pm);
                }
            }
            else
            {
                history.Add(pm);
            }
        }
    }
}
