/*
 * Declares two callback signatures: one reports a named elapsed duration, the other a single text
 * line.
 */
using System;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Windows.Interop;
using Common.AECObjects;
using Autodesk.AutoCAD.Runtime;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Windows;
using Common;

namespace Common
{
    /// <summary>
    /// Pairs a label with a TimeSpan, so a timed step can hand off how its duration is reported.
    /// </summary>
    public delegate void LogElapsedTimeDelegate(string name, TimeSpan elapsed);

    public delegate void WriteLineDelegate(string message);
}
