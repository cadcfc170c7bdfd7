/*
 * MicroStation add-in entry point. Its constructor selects list rows on focus, creates and
 * configures the Signal and Label item types in the active file, loads alignment names, subscribes
 * to master-file start and loads the AECMERGE pay item database. Key-in handlers reach it through
 * Instance() to open forms. The modeless place-signal form is held in a static field so that only
 * one is open at a time, while the update-labels and place-label forms are shown modally. Each
 * entry point first clears the element selection.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Bentley.Interop.MicroStationDGN;
using Bentley.MstnPlatformNET;
using Common;

namespace Signals
{
    [AddIn(MdlTaskID = "Signals")]
    public sealed class Program : AddIn
    {
        public static Program App { get; private set; }
        public static Bentley.Interop.MicroStationDGN.Application Microstation { get; private set; }
        private static PlaceSignalForm MainForm;
        /// <summary>
        /// Holds the place-signal form while it is open; it is null otherwise.
        /// </summary>
        private static int _MainFormVersion { get; } = 1;

        public static AECObjects.AECMergeDatabase aecdb { get; set; }
        public Program(IntPtr mdlDesc) : base(mdlDesc)
        {
            // A class handler fires when a ListViewItem or any control inside it is about to get
            // keyboard focus, so tabbing into a row's editor also selects that row.
            EventManager.RegisterClassHandler(typeof(ListViewItem), UIElement.PreviewGotKeyboardFocusEvent,
                new RoutedEventHandler((x, _) => (x as ListViewItem).IsSelected = true));
            // App must be set here because Keyin reaches the add-in only through Instance().
            App = this;
            Microstation = Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp;
            
            // Both item types are created before their properties are hidden, since hiding acts on
            // a type that already exists in the library.
            new SignalItemType().CreateItemType();
            new LabelItemType().CreateItemType();
            new SignalItemType().HideProperties();
            new LabelItemType().HideProperties();
            AlignmentUtility.LoadAlignmentNames();
            Session.Instance.OnMasterFileStart += Instance_OnMasterFileStart;
            SignalItemType.InitializeAECMergeDatabase();
        }

        /// <summary>
        /// Alignment names depend on the opened master file, so they are reloaded for each new
        /// file, and an open place-signal form is reset to match.
        /// </summary>
        private void Instance_OnMasterFileStart(Bentley.DgnPlatformNET.DgnFile dgnfile)
        {
            AlignmentUtility.LoadAlignmentNames();
            if (MainForm == null) return;
            MainForm.Reset();
        }

        protected override int Run(string[] commandLine)
        {
            return 0;
        }

        /// <summary>
        /// Reuses the open place-signal form rather than creating a second one.
        /// </summary>
        internal void LoadPlaceSignalForm()
        {
            ElementUtility.UnselectAllElements();
            if (MainForm == null)
            {
                MainForm = new PlaceSignalForm();
                // Clearing the field on close lets the next call build a new form instead of
                // bringing a closed one to the front.
                MainForm.FormClosed += (s, e) => { MainForm = null; };
                MainForm.Show();
            }
            else
                BringToFrontMainForm();
        }

        internal void LoadUpdateLabelsForm()
        {
            ElementUtility.UnselectAllElements();
            UpdateLabelsForm form = new UpdateLabelsForm();
            form.ShowDialog();
        }

        internal void BeginEditSignal()
        {
            ElementUtility.UnselectAllElements();
            Draw.EditSignal.InstallNewInstance();
        }

        internal void LoadPlaceLabelForm()
        {
            ElementUtility.UnselectAllElements();
            PlaceLabelForm form = new PlaceLabelForm();
            form.ShowDialog();
        }

        public static void BringToFrontMainForm()
        {
            if (MainForm != null) MainForm.BringToFront();
        }

        /// <summary>
        /// Alignment names are reloaded only when the form is open, because the early return skips
        /// the reload otherwise.
        /// </summary>
        public static void ResetMainForm()
        {
            if (MainForm == null) return;
            AlignmentUtility.LoadAlignmentNames();
            List<string> names = AlignmentUtility.AlignmentNames;
            if (MainForm != null)
                MainForm.Reset();
        }

        public static Program Instance()
        {
            return App;
        }

    }
}
