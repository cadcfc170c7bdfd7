// Stand-in for Autodesk.AutoCAD.ApplicationServices.Application (continued): the plug-ins' right-click menu
// extensions (the default menu's, and each runtime class's; stand-in only: DefaultContextMenus, ObjectContextMenus,
// read by tests to click an item), and the COM application object.
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Windows;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public static partial class Application
    {
        public static List<ContextMenuExtension> DefaultContextMenus { get; } = new List<ContextMenuExtension>();
        public static List<(RXClass rxClass, ContextMenuExtension menu)> ObjectContextMenus { get; } = new List<(RXClass, ContextMenuExtension)>();

        public static void AddDefaultContextMenuExtension(ContextMenuExtension extension) => DefaultContextMenus.Add(extension);
        public static void RemoveDefaultContextMenuExtension(ContextMenuExtension extension) => DefaultContextMenus.Remove(extension);
        public static void AddObjectContextMenuExtension(RXClass rxClass, ContextMenuExtension extension) => ObjectContextMenus.Add((rxClass, extension));
        public static void RemoveObjectContextMenuExtension(RXClass rxClass, ContextMenuExtension extension) => ObjectContextMenus.RemoveAll(m => m.rxClass == rxClass && m.menu == extension);

        /// <summary>The host's COM application object; the stand-in has no COM server (null).</summary>
        public static object AcadApplication => null;
    }
}
