// Part of the Autodesk host stand-in's program (acad.exe): loads a plug-in assembly as the host does. Its
// IExtensionApplication (the one the ExtensionApplication assembly attribute names, else every class that
// implements it) is created and initialised; its [CommandMethod] and [LispFunction] methods are found in the
// classes the CommandClass assembly attributes name, else in all its classes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Autodesk.AutoCAD.Runtime;

namespace Acad
{
    internal static class PluginLoader
    {
        /// <summary>The folders of the plug-ins loaded so far.</summary>
        private static readonly List<string> folders = new List<string>();

        static PluginLoader()
        {
            // A plug-in binds to the host library already loaded, never to a second copy beside it; else, as the host
            // does, to the library of that name in a loaded plug-in's own folder, whatever version it asks for.
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                var name = new AssemblyName(e.Name).Name;
                return AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name)
                    ?? folders.Select(f => Path.Combine(f, name + ".dll")).Where(File.Exists).Select(Assembly.LoadFrom).FirstOrDefault();
            };
        }

        internal static Assembly Load(string path)
        {
            var asm = Assembly.LoadFrom(Path.GetFullPath(path));
            var folder = Path.GetDirectoryName(asm.Location);
            if (!folders.Contains(folder)) folders.Add(folder);
            return asm;
        }

        internal static IEnumerable<Type> Types(Assembly asm)
        {
            try { return asm.GetTypes(); }
            catch (ReflectionTypeLoadException e) { return e.Types.Where(t => t != null); }
        }

        /// <summary>A class's methods, less those whose signatures name an assembly that is missing here (under Mono,
        /// WPF): the host on Windows reads them all, and the plug-in's other commands still register.</summary>
        private static IEnumerable<MethodInfo> Methods(Type t, BindingFlags flags)
        {
            MethodInfo[] methods;
            try { methods = t.GetMethods(flags); }
            catch (System.Exception e) when (e is FileNotFoundException || e is TypeLoadException) { yield break; }
            foreach (var m in methods)
            {
                bool readable;
                try { m.GetCustomAttributes(false); readable = true; }
                catch (System.Exception e) when (e is FileNotFoundException || e is TypeLoadException) { readable = false; }
                if (readable) yield return m;
            }
        }

        /// <summary>Whether the class is a plug-in application; false for a class Mono can't lay out (WPF fields).</summary>
        private static bool IsApplication(Type t)
        {
            try { return typeof(IExtensionApplication).IsAssignableFrom(t) && !t.IsAbstract && !t.IsInterface; }
            catch (TypeLoadException) { return false; }
        }

        internal static List<IExtensionApplication> ExtensionApplications(Assembly asm)
        {
            var named = asm.GetCustomAttributes<ExtensionApplicationAttribute>().Select(a => a.Type).Where(t => t != null).ToList();
            var types = named.Count > 0 ? named
                : Types(asm).Where(IsApplication).ToList();
            return types.Select(t => (IExtensionApplication)Activator.CreateInstance(t, true)).ToList();
        }

        internal static List<CommandEntry> Commands(Assembly asm)
        {
            var classes = asm.GetCustomAttributes<CommandClassAttribute>().Select(a => a.Type).ToList();
            var types = classes.Count > 0 ? classes : Types(asm).ToList();
            var list = new List<CommandEntry>();
            const BindingFlags flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static | BindingFlags.DeclaredOnly;
            foreach (var t in types)
                foreach (var m in Methods(t, flags))
                {
                    foreach (var c in m.GetCustomAttributes<CommandMethodAttribute>())
                    {
                        list.Add(new CommandEntry(c.GlobalName.ToUpperInvariant(), m, false));
                        if (!string.IsNullOrEmpty(c.GroupName))
                            list.Add(new CommandEntry((c.GroupName + "." + c.GlobalName).ToUpperInvariant(), m, false));
                    }
                    foreach (var l in m.GetCustomAttributes<LispFunctionAttribute>())
                        list.Add(new CommandEntry(l.GlobalName.ToUpperInvariant(), m, true));
                }
            return list;
        }
    }
}
