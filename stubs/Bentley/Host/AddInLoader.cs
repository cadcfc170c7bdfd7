// Stand-in for the host's add-in loading (mdl load / mdl unload): finds the add-in's assembly by path or task id,
// creates its AddIn subclass through the IntPtr constructor, reads its key-in table, then calls Run with the command line.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace Bentley.Host
{
    public static class AddInLoader
    {
        private static int descriptorCount;

        /// <summary>The folders of the add-ins loaded so far.</summary>
        private static readonly List<string> folders = new List<string>();

        static AddInLoader()
        {
            // As the host does, an add-in's library is found in a loaded add-in's own folder, whatever version it asks for.
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string name = new AssemblyName(e.Name).Name;
                return folders.Select(f => Path.Combine(f, name + ".dll")).Where(File.Exists).Select(Assembly.LoadFrom).FirstOrDefault();
            };
        }

        public static LoadedAddIn Load(string taskIdOrPath, string[] arguments)
        {
            string path = Find(taskIdOrPath);
            Assembly assembly = path != null ? Assembly.LoadFrom(path) : FindLoaded(taskIdOrPath);
            if (path != null && !folders.Contains(Path.GetDirectoryName(path)))
                folders.Add(Path.GetDirectoryName(path));
            if (assembly == null)
            {
                HostRuntime.Print("MDL load failed: " + taskIdOrPath + " not found");
                return null;
            }
            // An assembly may hold several add-ins: the one whose task id was asked for comes first.
            foreach (Type type in LoadableTypes(assembly).OrderBy(t => string.Equals(AttributeValue(t, "MdlTaskID"), taskIdOrPath, StringComparison.OrdinalIgnoreCase) ? 0 : 1))
            {
                if (type.IsAbstract || !typeof(IHostedAddIn).IsAssignableFrom(type))
                    continue;
                string taskId = AttributeValue(type, "MdlTaskID") ?? type.Name;
                LoadedAddIn loadedBefore = HostRuntime.AddIns.FirstOrDefault(a => string.Equals(a.TaskId, taskId, StringComparison.OrdinalIgnoreCase));
                if (loadedBefore != null)
                {
                    HostRuntime.Print("MDL application " + taskId + " is already loaded");
                    // An add-in of the older API is told it was loaded again.
                    (loadedBefore.Instance as Bentley.MicroStation.AddIn)?.RaiseReload();
                    (loadedBefore.Instance as Bentley.MstnPlatformNET.AddIn)?.RaiseReload(new[] { taskId }.Concat(arguments).ToArray());
                    return null;
                }
                ConstructorInfo constructor = type.GetConstructor(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
                    null, new[] { typeof(IntPtr) }, null);
                if (constructor == null)
                    continue;
                LoadedAddIn addIn = new LoadedAddIn { TaskId = taskId, Assembly = assembly };
                addIn.Instance = constructor.Invoke(new object[] { new IntPtr(++descriptorCount) });
                ReadKeyinTable(addIn, AttributeValue(type, "KeyinTree"));
                HostRuntime.AddIns.Add(addIn);
                HostRuntime.Print("Loaded " + taskId + " (" + type.FullName + ", " + addIn.Keyins.Count + " key-ins) from " + assembly.Location);
                List<string> commandLine = new List<string> { taskId };
                commandLine.AddRange(arguments);
                int status = ((IHostedAddIn)addIn.Instance).Start(commandLine.ToArray());
                HostRuntime.Print(taskId + " Run returned " + status);
                return addIn;
            }
            HostRuntime.Print("MDL load failed: no AddIn class in " + assembly.Location);
            return null;
        }

        public static void Unload(LoadedAddIn addIn)
        {
            ((IHostedAddIn)addIn.Instance).Unload();
            HostRuntime.AddIns.Remove(addIn);
            HostRuntime.Print("Unloaded " + addIn.TaskId);
        }

        /// <summary>A path to an assembly, or task id.dll in MS_ADDINPATH, the current folder or the program's folder.</summary>
        private static string Find(string taskIdOrPath)
        {
            if (File.Exists(taskIdOrPath))
                return Path.GetFullPath(taskIdOrPath);
            List<string> folders = new List<string>();
            string addInPath;
            if (HostRuntime.Variables.TryGetValue("MS_ADDINPATH", out addInPath))
                folders.AddRange(addInPath.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries));
            folders.Add(Directory.GetCurrentDirectory());
            folders.Add(AppDomain.CurrentDomain.BaseDirectory);
            foreach (string folder in folders)
            {
                string candidate = Path.Combine(folder.Trim(), taskIdOrPath + ".dll");
                if (File.Exists(candidate))
                    return Path.GetFullPath(candidate);
            }
            return null;
        }

        /// <summary>An already loaded assembly holding the add-in with this task id.</summary>
        private static Assembly FindLoaded(string taskId)
        {
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (assembly.IsDynamic) continue;
                Type[] types;
                try { types = assembly.GetTypes(); } catch (ReflectionTypeLoadException) { continue; }
                if (types.Any(t => !t.IsAbstract && typeof(IHostedAddIn).IsAssignableFrom(t) &&
                                   string.Equals(AttributeValue(t, "MdlTaskID"), taskId, StringComparison.OrdinalIgnoreCase)))
                    return assembly;
            }
            return null;
        }

        /// <summary>A property of the add-in's AddIn attribute (either API generation).</summary>
        private static string AttributeValue(Type type, string property)
        {
            foreach (object attribute in type.GetCustomAttributes(false))
            {
                if (attribute.GetType().Name != "AddInAttribute") continue;
                PropertyInfo info = attribute.GetType().GetProperty(property);
                string value = info == null ? null : info.GetValue(attribute) as string;
                return string.IsNullOrEmpty(value) ? null : value;
            }
            return null;
        }

        /// <summary>
        /// Reads the embedded key-in table: the resource KeyinTree names, or else the one named commands.xml. Each
        /// KeyinHandler element maps its Keyin words to its Function, "Namespace.Class.Method" taking (string unparsed).
        /// </summary>
        private static void ReadKeyinTable(LoadedAddIn addIn, string keyinTree)
        {
            string[] names = addIn.Assembly.GetManifestResourceNames();
            string resource = keyinTree == null ? null : names.FirstOrDefault(n => string.Equals(n, keyinTree, StringComparison.OrdinalIgnoreCase))
                ?? names.FirstOrDefault(n => n.EndsWith("." + keyinTree, StringComparison.OrdinalIgnoreCase));
            if (resource == null)
                resource = names.FirstOrDefault(n => n.Equals("commands.xml", StringComparison.OrdinalIgnoreCase) ||
                                                     n.EndsWith(".commands.xml", StringComparison.OrdinalIgnoreCase));
            if (resource == null)
                return;
            XDocument table;
            using (Stream stream = addIn.Assembly.GetManifestResourceStream(resource))
                table = XDocument.Load(stream);
            foreach (XElement handler in table.Descendants().Where(e => e.Name.LocalName == "KeyinHandler"))
            {
                string keyin = (string)handler.Attribute("Keyin");
                string function = (string)handler.Attribute("Function");
                int dot = function.LastIndexOf('.');
                Type type = addIn.Assembly.GetType(function.Substring(0, dot), true);
                MethodInfo method = type.GetMethod(function.Substring(dot + 1), BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic,
                    null, new[] { typeof(string) }, null);
                if (method == null)
                    throw new MissingMethodException(function + "(string)");
                addIn.Keyins.Add(new KeyinHandler(keyin, method));
            }
        }

        /// <summary>The assembly's types; those that fail to load (an add-in naming WPF, which Mono lacks), or to be
        /// looked at (a form holding a WPF host as a field, 216's), are skipped.</summary>
        private static Type[] LoadableTypes(Assembly assembly)
        {
            Type[] types;
            try { types = assembly.GetTypes(); }
            catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
            return types.Where(t =>
            {
                try
                {
                    t.GetCustomAttributes(false);
                    typeof(IHostedAddIn).IsAssignableFrom(t);
                    return true;
                }
                catch (TypeLoadException) { return false; }
            }).ToArray();
        }
    }
}
