// Stand-in for Autodesk.AutoCAD.ApplicationServices.DrawingOpenEventArgs: the drawing file that was opened.
using System;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public class DrawingOpenEventArgs : EventArgs
    {
        internal DrawingOpenEventArgs(string fileName) { FileName = fileName; }
        public string FileName { get; }
    }
}
