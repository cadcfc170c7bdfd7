/*
 * Entry class for a MicroStation add-in: the constructor stores the instance in a static property
 * that Instance() returns, so static keyin handlers can reach it. Run subscribes to the reload and
 * unload events, whose handlers are empty, and drawShape shows a wait cursor before installing a
 * DrawShape instance.
 */
using System;
using System.Windows.Forms;

using Bentley.MstnPlatformNET;

namespace MileRix
    {
    [AddIn(MdlTaskID = "MileRix")]
    internal sealed class MileRix : AddIn
        {
        static internal MileRix MicroStationAddin
            {
            get; private set;
            }
        private MileRix(System.IntPtr mdlDesc) : base(mdlDesc)
            {
            // Until the constructor runs, this property holds its default null, so Instance()
            // returns null.
            MicroStationAddin = this;
            }

        protected override int Run(string[] commandLine)
            {
            ReloadEvent += MileRix_ReloadEvent;
            UnloadedEvent += MileRix_UnloadedEvent;

            return 0;
            }

        void MileRix_ReloadEvent(AddIn sender, AddIn.ReloadEventArgs eventArgs)
            {
            }


        void MileRix_UnloadedEvent(AddIn sender, AddIn.UnloadedEventArgs eventArgs)
            {
            }

        internal static MileRix Instance()
            {
            return MicroStationAddin;
            }

        internal void drawShape()
            {
            // Shows the Windows Forms wait cursor before the DrawShape tool is installed.
            Cursor.Current = Cursors.WaitCursor;
            DrawShape.InstallNewInstance();
            }

        protected override void OnUnloading(UnloadingEventArgs eventArgs)
            {
            base.OnUnloading(eventArgs);
            }

        private static System.Resources.ResourceManager resourceManager
            {
            get
                {
                return global::MileRix.Properties.Resources.ResourceManager;
                }
            }
        }


    }
