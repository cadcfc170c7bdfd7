// Stand-in for Autodesk.AutoCAD.ApplicationServices.Application: the host application as plug-ins see it (the
// same state as Core.Application) and its way of showing a plug-in's forms: modal (waits until closed) or
// modeless (left open beside the command line).
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static partial class Application
    {
        public static DocumentCollection DocumentManager => Core.Application.DocumentManager;
        public static Autodesk.AutoCAD.Windows.StatusBar StatusBar { get; } = (Autodesk.AutoCAD.Windows.StatusBar)System.Activator.CreateInstance(typeof(Autodesk.AutoCAD.Windows.StatusBar), true);

        public static event EventHandler QuitWillStart
        {
            add => Core.Application.QuitWillStart += value;
            remove => Core.Application.QuitWillStart -= value;
        }

        public static event EventHandler BeginQuit
        {
            add => Core.Application.BeginQuit += value;
            remove => Core.Application.BeginQuit -= value;
        }

        public static void ShowAlertDialog(string message) => Core.Application.ShowAlertDialog(message);
        public static object GetSystemVariable(string name) => Core.Application.GetSystemVariable(name);
        public static void SetSystemVariable(string name, object value) => Core.Application.SetSystemVariable(name, value);

        public static DialogResult ShowModalDialog(Form formToShow) => ShowModalDialog(null, formToShow, true);
        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow) => ShowModalDialog(owner, formToShow, true);
        /// <summary>
        /// This stub ignores persistSizeAndPosition, here and in the modeless overloads, while the
        /// host keeps the form's size and position between showings when it is true.
        /// </summary>
        public static DialogResult ShowModalDialog(IWin32Window owner, Form formToShow, bool persistSizeAndPosition) =>
            owner == null ? formToShow.ShowDialog() : formToShow.ShowDialog(owner);

        public static void ShowModelessDialog(Form formToShow) => ShowModelessDialog(null, formToShow, true);
        public static void ShowModelessDialog(IWin32Window owner, Form formToShow) => ShowModelessDialog(owner, formToShow, true);
        public static void ShowModelessDialog(IWin32Window owner, Form formToShow, bool persistSizeAndPosition)
        {
            if (owner == null) formToShow.Show(); else formToShow.Show(owner);
        }
    }
}
