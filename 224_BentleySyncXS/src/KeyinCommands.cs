/*
 * Shows the add-in's main form from a key-in, first creating it when none exists or the last one
 * was disposed; if creation fails, nothing is shown.
 */
using System;
using System.Windows.Forms;

using Bentley.Interop.MicroStationDGN;
using Bentley.MicroStation.InteropServices;

namespace Bentley.SyncXS
{
    class KeyinCommands
    {
        const int SUCCESS = 0;

        public static void Start(String unparsed)
        {
            if (SyncXSAddIn.MainForm == null || SyncXSAddIn.MainForm.IsDisposed)
            {
                if (!SyncXSAddIn.InstantiateForm()) return;
            }

            SyncXSAddIn.MainForm.Show();
        }
    }
}
