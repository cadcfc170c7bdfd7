/*
 * Polls the file system until a given file appears, for callers that must wait on output written
 * by another process. It checks every quarter second and gives up silently after a fixed limit.
 */
using Autodesk.AutoCAD.Interop;
using Autodesk.AutoCAD.Interop.Common;
using System;
using System.Windows;
using System.Threading;
using System.IO;
using DocumentFormat.OpenXml.Drawing.Charts;
using DocumentFormat.OpenXml.Drawing.Diagrams;
using DocumentFormat.OpenXml.Drawing.Wordprocessing;
using System.Windows.Forms;

namespace PelteNia
{
    class Common
    {
        internal static void WaitForFile(String path)
        {
            int count = 0;
            // The limit is 1200 polls of 250 ms, about five minutes, after which the method
            // returns whether or not the file exists.
            while (!System.IO.File.Exists(path) && count < 1200)
            {
                System.Threading.Thread.Sleep(250);
                count++;
            }
        }
    }
}
