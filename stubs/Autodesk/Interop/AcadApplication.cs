// Stand-in for Autodesk.AutoCAD.Interop.AcadApplication, the host's COM application object that programs outside
// the host reach (their Marshal.GetActiveObject / CreateObject of the host's ProgId). GetInterfaceObject makes
// the COM-visible class of a loaded plug-in whose ProgId attribute names it, as the host does for registered
// add-in components; an unknown ProgId throws as the host does. ActiveDocument is the active drawing. Quit ends the stand-in application (its drawings
// are closed).
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Autodesk.AutoCAD.Interop
{
    public class AcadApplication
    {
        public bool Visible { get; set; }
        public Common.AcWindowState WindowState { get; set; } = Common.AcWindowState.acNorm;

        /// <summary>The active drawing (COM error when none is open).</summary>
        public AcadDocument ActiveDocument
        {
            get
            {
                var document = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                if (document == null) throw new COMException("No document is active", unchecked((int)0x80004005));
                return new AcadDocument(document);
            }
        }

        public object GetInterfaceObject(string ProgID)
        {
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type[] types;
                try { types = assembly.GetTypes(); }
                catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
                Type match = types.FirstOrDefault(t => t.IsClass && !t.IsAbstract &&
                    string.Equals(t.GetCustomAttribute<ProgIdAttribute>()?.Value, ProgID, StringComparison.OrdinalIgnoreCase));
                if (match != null) return Activator.CreateInstance(match);
            }
            throw new COMException("Problem in loading application: " + ProgID, unchecked((int)0x800401F3));
        }

        public void Quit()
        {
            foreach (var document in ApplicationServices.Core.Application.DocumentManager.Cast<ApplicationServices.Document>().ToList())
                document.CloseAndDiscard();
            Visible = false;
        }
    }
}
