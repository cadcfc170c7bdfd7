/*
 * Static key-in handlers. Each one logs a trace entry and then hands off to the single Program
 * add-in to open a form or start the edit-signal tool, and every handler ignores the unparsed
 * argument text.
 */
using System.Windows;
using Bentley.MstnPlatformNET;
using Bentley.Windowing;
using Common;
using Path = System.IO.Path;

namespace Signals
{
    // ReSharper disable once UnusedType.Global
    // ReSharper disable once InconsistentNaming
    public class Keyin
    {
        public static void CmdPlaceLabel(string unparsed)
        {
            LogUtility.LogTrace("Keyin.CmdPlaceLabel()");

            // Program.Instance() returns the object that the add-in constructor stored, so these
            // handlers depend on the add-in having been loaded first.
            Program.Instance().LoadPlaceLabelForm();
        }

        public static void CmdPlaceSignal(string unparsed)
        {
            LogUtility.LogTrace("Keyin.CmdPlaceSignal()");

            Program.Instance().LoadPlaceSignalForm();
        }

        public static void CmdUpdateLabels(string unparsed)
        {
            LogUtility.LogTrace("Keyin.CmdUpdateLabels()");

            Program.Instance().LoadUpdateLabelsForm();
        }

        public static void CmdEditSignal(string unparsed)
        {
            LogUtility.LogTrace("Keyin.CmdEditSignal()");

            Program.Instance().BeginEditSignal();
        }
    }
}
