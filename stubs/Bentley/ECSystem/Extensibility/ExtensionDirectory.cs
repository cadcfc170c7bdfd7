// Stand-in for the host's directory of extensions (Bentley.ECSystem.Extensibility.ExtensionDirectory): the
// implementations of a type are the type itself when it is a concrete class, those registered for it and the concrete
// classes marked [ECExtension] in the loaded assemblies that derive from it; each implementation has one shared instance, made on first request.
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Bentley.ECSystem.Extensibility
{
    public static class ExtensionDirectory
    {
        private static readonly Dictionary<Type, List<Type>> registered = new Dictionary<Type, List<Type>>();
        private static readonly Dictionary<Type, object> shared = new Dictionary<Type, object>();
        private static readonly object sync = new object();

        public static void AddInterfaceImplementation(Type interfaceType, Type implementation)
        {
            lock (sync)
            {
                List<Type> list;
                if (!registered.TryGetValue(interfaceType, out list))
                    registered[interfaceType] = list = new List<Type>();
                if (!list.Contains(implementation))
                    list.Add(implementation);
            }
        }

        /// <summary>A concrete class is its own first implementation.</summary>
        public static Type[] GetImplementationsOf(Type type)
        {
            List<Type> result = new List<Type>();
            if (type.IsClass && !type.IsAbstract)
                result.Add(type);
            lock (sync)
            {
                List<Type> list;
                if (registered.TryGetValue(type, out list))
                    result.AddRange(list.FindAll(t => !result.Contains(t)));
            }
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                Type[] types;
                try
                {
                    types = assembly.GetTypes();
                }
                catch (ReflectionTypeLoadException e)
                {
                    types = e.Types;
                }
                foreach (Type candidate in types)
                {
                    if (candidate == null || candidate.IsAbstract || !candidate.IsClass || result.Contains(candidate))
                        continue;
                    if (type.IsAssignableFrom(candidate) && candidate.IsDefined(typeof(ECExtensionAttribute), false))
                        result.Add(candidate);
                }
            }
            return result.ToArray();
        }

        /// <summary>The shared instances of the type's implementations, as an array of the type.</summary>
        public static Array GetSharedImplementationsOf(Type type)
        {
            List<object> instances = new List<object>();
            foreach (Type implementation in GetImplementationsOf(type))
            {
                object instance;
                lock (sync)
                {
                    if (!shared.TryGetValue(implementation, out instance))
                    {
                        if (implementation.GetConstructor(Type.EmptyTypes) == null)
                            continue;
                        instance = Activator.CreateInstance(implementation);
                        shared[implementation] = instance;
                    }
                }
                instances.Add(instance);
            }
            Array result = Array.CreateInstance(type, instances.Count);
            for (int i = 0; i < instances.Count; i++)
                result.SetValue(instances[i], i);
            return result;
        }
    }
}
