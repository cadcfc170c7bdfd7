// Stand-in for Autodesk.AutoCAD.Interop.AcadApplicationClass, the host's COM application class that a program
// outside the host creates (new AcadApplicationClass()) to start the host. The stand-in has no COM server: creating
// it starts the stand-in host program's command line in this process (acad.exe, beside the program; the host's
// "class not registered" error without it) with a new drawing, as the host starts with one.
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using AutodeskHost;

namespace Autodesk.AutoCAD.Interop
{
    public class AcadApplicationClass : AcadApplication
    {
        public AcadApplicationClass()
        {
            if (HostCommandLine.Run == null)
            {
                string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "acad.exe");
                if (!File.Exists(exe)) throw new COMException("Class not registered", unchecked((int)0x80040154));
                Activator.CreateInstance(Assembly.LoadFrom(exe).GetType("Acad.AcadSession", true), new StringReader(""), Console.Out);
            }
            if (ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument == null) HostSession.New(null);
        }
    }
}
