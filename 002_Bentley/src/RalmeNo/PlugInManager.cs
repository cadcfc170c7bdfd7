using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Bentley.ECSystem.Logging;
using Bentley.Logging;

namespace Bentley.RalmeNo
{
    /// <summary>
    /// Equality and hashing use only the simple assembly name, so different versions or cultures of
    /// the same assembly compare equal.
    /// </summary>
    public struct PluginAssembly
    {
        public PluginAssembly(AssemblyName name)
        {
            m_name = name;
        }
        /// <summary>
        /// The hash code must stay consistent with Equals, which is why it is also based only on
        /// the simple name.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (false == (obj is PluginAssembly))
            {
                return false;
            }

            PluginAssembly other = (PluginAssembly)obj;
            return other.m_name.Name == m_name.Name;
        }

        public override int GetHashCode()
        {
            return m_name.Name.GetHashCode();
        }

        public string Name
        {
            get { return m_name.Name; }
        }

        AssemblyName m_name;
    }

    /// <summary>
    /// Class that assists the management of Civil plug-in classes.
    /// </summary>
    public sealed class PlugInManager
    {
        Dictionary<Type, List<Type>> m_plugIns = new Dictionary<Type, List<Type>>();
        List<PluginAssembly> m_plugInAssemblies = new List<PluginAssembly>();
        string m_activeProduct = string.Empty;

        private void LoadAssembly(string assemblyName, Type attributeType, bool throwOnNotFound)
        {
            LoadAssembly(assemblyName, attributeType, throwOnNotFound, null, null);
        }

        private void LoadAssembly(string assemblyName, Type attributeType, bool throwOnNotFound, string attributePropertyName, string attributePropertyValue)
        {
            if (null == assemblyName)
            {
                throw new ArgumentNullException("assemblyName");
            }

            if (null == attributeType)
            {
                throw new ArgumentNullException("attributeType");
            }

            // Returns null only when throwOnNotFound is false and the assembly could not be found
            // or was not a valid image.
            Assembly assembly = LoadAssembly(assemblyName, throwOnNotFound);

            if (null == assembly)
            {
                return;
            }

            // retrieve all the types within the assembly and investigate each one.
            Type[] types = assembly.GetTypes();
            for (int i = 0; i < types.Length; i++)
            {
                Type currentType = types[i];

                // see if this type has the assembly attribute applied
                Attribute currentAttr = Attribute.GetCustomAttribute(currentType, attributeType);
                if (null != currentAttr)
                {
                    if (attributePropertyName != null)
                    {
                        PropertyInfo info = currentAttr.GetType().GetProperty(attributePropertyName);
                        // A type is skipped when the named attribute property does not equal
                        // attributePropertyValue, using string equality. A missing property makes
                        // info null and throws.
                        if ((string)(info.GetValue(currentAttr, null)) != attributePropertyValue)
                            continue;
                    }
                    // The instance is created for its constructor's side effects only; the object
                    // is discarded.
                    assembly.CreateInstance(currentType.FullName);
                }
            }
        }

        private Assembly LoadAssembly(string assemblyName, bool throwOnNotFound)
        {
            Assembly lAssembly = null;
            if (throwOnNotFound)
            {
                // When throwOnNotFound is true, any load failure goes straight to the caller.
                lAssembly = Assembly.Load(assemblyName);
            }
            else
            {
                try
                {
                    lAssembly = Assembly.Load(assemblyName);
                }
                catch (FileNotFoundException fileNotFoundException)
                {
                    // swallow exception
                    string message = fileNotFoundException.Message;
                }
                catch (BadImageFormatException)
                {
                    // swallow exception
                }
            }

            return lAssembly;
        }

        private Type[] LoadTypesFromAssembly(string assemblyName, Type attributeType, bool throwOnNotFound)
        {
            if (null == assemblyName)
            {
                throw new ArgumentNullException("assemblyName");
            }

            if (null == attributeType)
            {
                throw new ArgumentNullException("attributeType");
            }

            // load the assembly
            Assembly assembly = LoadAssembly(assemblyName, throwOnNotFound);

            if (null == assembly)
            {
                return null;
            }

            List<Type> types = null;

            // GetTypes can throw ReflectionTypeLoadException when a dependency is missing. In that
            // case the whole assembly is skipped and null is returned, even if some types did
            // load.
            try
            {
                types = new List<Type>();

                // retrieve all the types within the assembly and investigate each one.
                Type[] lTypes = assembly.GetTypes();
                for (int i = 0; i < lTypes.Length; i++)
                {
                    Type currentType = lTypes[i];

                    // see if this type has the assembly attribute applied
                    Attribute currentAttr = Attribute.GetCustomAttribute(currentType, attributeType);

                    if (null == currentAttr)
                    {
                        continue;
                    }

                    types.Add(currentType);
                }
            }
            catch (FileNotFoundException)
            {
                return null;
            }
            catch (ReflectionTypeLoadException)
            {
                return null;
            }

            return types.ToArray();
        }

        private Type[] LoadTypesFromAssembliesPath (string pathString, string fileMask, Type attributeType)
        {
            if (null == fileMask)
            {
                throw new ArgumentNullException("fileMask");
            }

            if (null == pathString)
            {
                return null;
            }

            // The path argument is a semicolon-separated list. Entries that are not existing
            // directories are skipped, so empty segments do no harm.
            var lPathStrings = pathString.Split (";".ToCharArray ());
            var retVal = new List<Type>();

            for (int pathCnt = 0; pathCnt < lPathStrings.Length; pathCnt++)
                {
                string pathnameForDir = lPathStrings[pathCnt];
                if (!Directory.Exists (pathnameForDir))
                    continue;

                var lFiles = Directory.GetFiles (pathnameForDir, fileMask);
                for (int i = 0; i < lFiles.Length; i++)
                    {
                    // Only the file name without its extension is passed to Assembly.Load. This
                    // resolves through the normal probing rules, not from this directory, so a
                    // file outside the probe paths is silently not found.
                    string assemblyName = Path.GetFileNameWithoutExtension (lFiles[i]);

                    // load the plugin Types from the assembly
                    Type[] plugInTypes = LoadTypesFromAssembly (assemblyName, attributeType, false);

                    if (null != plugInTypes)
                        {
                        for (int j = 0; j < plugInTypes.Length; j++)
                            retVal.Add (plugInTypes[j]);
                        }
                    }
                }

            return retVal.ToArray ();
            }
        /// <summary>
        /// Must be set before the plug-in classes are located, because product filtering happens
        /// during discovery and is not done again on lookup.
        /// </summary>
        public void SetActiveProduct(string activeProduct)
        {
            m_activeProduct = activeProduct;
        }

        public void LocatePlugInClassesInAssemblies(string assemblyPath, string mask)
        {
            DiscoverPlugIns(LoadTypesFromAssembliesPath(assemblyPath, mask, typeof(CivilPlugInAttribute)));
        }

        public void LocatePlugInClasses(Type[] plugInTypes)
        {
            DiscoverPlugIns(plugInTypes);
        }

        public static PlugInManager Instance
        {
            get
            {
                // The lazy singleton is created without locking, so it assumes it is only used
                // from a single thread.
                if( null == s_instance )
                {
                    s_instance = new PlugInManager();
                }
                return s_instance;
            }
        }

        static PlugInManager s_instance = null;
        static Bentley.Logging.ILogger s_logger = null;
        public static Bentley.Logging.ILogger Logger
        {
            get
            {
                if (s_logger == null)
                    s_logger = Bentley.ECSystem.Logging.LoggerManager.CreateLogger("Civil.BCSystem.PlugInManager");
                return s_logger;
            }
        }

        /// <summary>
        /// Clears the discovered types and the active product but not the static instance or the
        /// logger.
        /// </summary>
        internal void Reset()
        {
            m_plugIns.Clear();
            m_plugInAssemblies.Clear();
            m_activeProduct = string.Empty;
        }

        /// <summary>
        /// The ConstructInstanceOf operation is used to construct an instance of an object based on its System.Type.
        /// </summary>
        /// <param name="type">
        /// <para>The System.Type of the object to construct.</para>
        /// </param>
        /// <returns>
        /// <para>An instance of the object represented by the speicifed System.Type, or null if instantiation failed.</para>
        /// </returns>
        /// <remarks>
        /// <para>The System.Type specified in the type parameter must have a parameterless constructor or have a GetInstance
        /// static method otherwise the method will fail and null will be returned.</para>
        /// </remarks>
        internal static object ConstructInstanceOf(Type type)
        {
            try
            {
                ConstructorInfo constructor = type.GetConstructor(new Type[] { });
               
                // With no public parameterless constructor, the code falls back to a public static
                // parameterless GetInstance method, which is invoked with a null target.
                if (constructor == null)
                {
                    // because the constructor is not publi we will check to see if there is a static method 
                    // called GetInstance.  If not then we are unable to instantiate this type.
                    MethodInfo method = type.GetMethod("GetInstance", new Type[] { });
                    if (method == null)
                    {
                        Logger.error("Failed to initialize extension type '" + type.FullName + "' because it does not contain a parameterless constructor and does not have a configuration element in the config file.");
                        return null;
                    }
                    return method.Invoke(type, null);
                }

                return constructor.Invoke(null);
            }
            catch (ApplicationException appEx)
            {
                LogException(type, appEx);
            }
            catch (SystemException sysEx)
            {
                LogException(type, sysEx);
            }
            catch
            {
            }

            return null;
        }

        /// <summary>
        /// The message is assembled but never written to any output.
        /// </summary>
        private static void LogException(Type type, Exception ex)
        {
            string message = "Failed to initialize extension type '" + type.FullName +
                             "' because the following error occurred.\n" + ex.Message + "\n" + ex.StackTrace;

            if (ex.InnerException != null)
            {
                message += "\nInnerException:" + ex.InnerException.Message + "\n" + ex.InnerException.StackTrace;
            }
        }

        private void DiscoverPlugIns(Type[] plugInTypes)
        {
            if (plugInTypes == null)
                return;

            List<Type> types = new List<Type>( plugInTypes );
            foreach (Type type in types)
            {
                // Only CivilPlugInAttribute is matched, not subclasses, because
                // GetCustomAttributes is called with inherit false. The AttributeUsage setting
                // also allows only one such attribute per class.
                foreach (Object attr in type.GetCustomAttributes(typeof(CivilPlugInAttribute), false))
                {
                    string productName = (string)typeof(CivilPlugInAttribute).GetProperty("ProductName").GetValue(attr, null);
                    // The comparison is ordinal and case-sensitive. A product name other than
                    // "ALL" matches only if SetActiveProduct has been called with exactly that
                    // string.
                    if (((productName == "ALL") || (productName == m_activeProduct)))
                    {
                        // The key is the runtime attribute type, so lookups must pass
                        // typeof(CivilPlugInAttribute), or a subclass when one is applied.
                        Type keyType = attr.GetType();
                        if (m_plugIns.ContainsKey(keyType))
                        {
                            // Duplicate types are ignored, so locating the same types again adds
                            // nothing.
                            if (!m_plugIns[keyType].Contains(type))
                                m_plugIns[keyType].Add(type);
                        }
                        else
                        {
                            List<Type> newEntry = new List<Type>();
                            newEntry.Add(type);
                            m_plugIns.Add(keyType, newEntry);
                        }
                        PluginAssembly pluginAssembly = new PluginAssembly(type.Assembly.GetName());
                        if (! m_plugInAssemblies.Contains(pluginAssembly) )
                        {
                            m_plugInAssemblies.Add(pluginAssembly);
                        }
                    }
                }
            }
        }

        #region IPlugInManager Members
        private object InstantiatePlugIn(Type plugIn)
        {
            Logger.message(SEVERITY.LOG_DEBUG, "Instantiating PlugIn '{0}'", plugIn.FullName);
            object plugInObject = ConstructInstanceOf(plugIn);

            return plugInObject;
        }

        /// <summary>
        /// Returns the first registered type from the given assembly, in discovery order.
        /// Assemblies are matched by simple name only.
        /// </summary>
        private Type GetPlugIn(PluginAssembly assemblyName, Type attributeType)
        {
            List<Type> plugIns;
            if (m_plugInAssemblies.Contains(assemblyName) && m_plugIns.TryGetValue(attributeType, out plugIns))
            {
                foreach (var plugIn in plugIns)
                {
                    PluginAssembly plugInAssemblyName = new PluginAssembly(plugIn.Assembly.GetName());
                    if (plugInAssemblyName.Equals(assemblyName))
                    {
                        return plugIn;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// The LoadPlugInClass operation is used to load (instantiate) a class that has been registered as a
        /// Civil plug-in that has a particular assembly name.
        /// </summary>
        /// <param name="assemblyName">
        /// <para>The assembly name of the desired plug-in object.</para>
        /// </param>
        /// <returns>
        /// <para>The object that has been instantiates.</para>
        /// </returns>
        public object LoadPlugInClass(PluginAssembly assemblyName, Type attributeType)
        {
            Type plugInType = GetPlugIn(assemblyName, attributeType);

            if (plugInType != null)
            {
                return InstantiatePlugIn(plugInType);
            }
            return null;
        }

        /// <summary>
        /// The PlugInExists operation determines if a plug-in type has been specified that has the
        /// provided type name.
        /// </summary>
        /// <param name="assemblyName">
        /// <para>The assembly name of the plug-in object to locate.</para>
        /// </param>
        /// <returns>
        /// <para>True if the plug-in exists, false otherwise</para>
        /// </returns>
        public bool PlugInExists(PluginAssembly assemblyName, Type attributeType)
        {
            return (null != GetPlugIn(assemblyName, attributeType));
        }

        /// <summary>
        /// The LoadPlugInClasses operation is used to load (instantiate) the classes that have been specified
        /// using a particular attribute type . For example, calling LoadPlugInClasses(typeof(CommandPropertyAttribute)) will locate and instantiate
        /// all classes that have been registered as CommandPropertyAttributes.
        /// </summary>
        /// <returns>
        /// <para>An array of object instances that have been instantiated.</para>
        /// </returns>
        public object[] LoadPlugInClasses(Type attributeType)
        {
            object[] plugInObjects = LoadPlugInClasses(attributeType, string.Empty, null);
 
            return plugInObjects;
        }

        /// <summary>
        /// The LoadPlugInClasses operation is used to load (instantiate) the classes that have been specified
        /// using a particular attribute type and an attribute property value.  This can be used to find plugins
        /// based upon categories of plugins that are stored as attribute properties.
        /// </summary>
        /// <param name="attributeType">
        /// <para>The type of the attributes that will be used to locate the plug-in objects to instantiate.</para>
        /// </param>
        /// <param name="attributePropertyName">
        /// <para>The name of the attribute property that will be compared when locating the plug-in objects to instantiate.</para>
        /// </param>
        /// <param name="filterPropertyValue">
        /// <para>The value of the attribute property that will be compared when locating the plug-in objects to instantiate.</para>
        /// </param>
        /// <returns>
        /// <para>An array of object instances that have been instantiated.</para>
        /// </returns>
        public object[] LoadPlugInClasses(Type attributeType, string attributePropertyName, object filterPropertyValue)
        {
            List<object> plugInObjects = new List<object>();
            List<Type> plugIns;
            if (m_plugIns.TryGetValue(attributeType, out plugIns))
            {
                foreach (var plugIn in plugIns)
                {
                    // Reads attributes of the requested type, so the filtered property must exist
                    // on attributeType itself.
                    foreach (Attribute attr in plugIn.GetCustomAttributes(attributeType, false))
                    {
                        object aspectValue = null;
                        if (!string.IsNullOrEmpty(attributePropertyName))
                        {
                            aspectValue = attributeType.GetProperty(attributePropertyName).GetValue(attr, null);
                        }

                        // The comparison uses value equality on objects. A null filter with no
                        // property name matches every plug-in.
                        if (object.Equals(aspectValue, filterPropertyValue))
                        {
                            plugInObjects.Add(InstantiatePlugIn(plugIn));
                        }
                        else
                        {
                            // Collection-valued properties match if any element equals the filter
                            // object. The break instantiates the plug-in at most once per
                            // attribute.
                            System.Collections.IEnumerable aspectValueList = aspectValue as System.Collections.IEnumerable;
                            if (aspectValueList != null)
                            {
                                foreach (object listedValue in aspectValueList)
                                {
                                    if (object.Equals(listedValue, filterPropertyValue))
                                    {
                                        plugInObjects.Add(InstantiatePlugIn(plugIn));
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return plugInObjects.ToArray();
        }

        /// <summary>
        /// The LoadPlugInClass operation is used to load (instantiate) the class that has been specified
        /// using a particular attribute type and an attribute property value.  This can be used to find plugins
        /// based upon categories of plugins that are stored as attribute properties.
        /// </summary>
        /// <param name="attributeType">
        /// <para>The type of the attributes that will be used to locate the plug-in objects to instantiate.</para>
        /// </param>
        /// <param name="attributePropertyName">
        /// <para>The name of the attribute property that will be compared when locating the plug-in objects to instantiate.</para>
        /// </param>
        /// <param name="filterPropertyValue">
        /// <para>The value of the attribute property that will be compared when locating the plug-in objects to instantiate.</para>
        /// </param>
        /// <returns>
        /// <para>An object instance that have been instantiated that matches the criteria.  This method will return null if there
        /// were no registered plugins that match the specified values, or if more than one plugin matches them.
        /// </para>
        /// </returns>
        public object LoadPlugInClass(Type attributeType, string attributePropertyName, object filterPropertyValue)
        {
            object[] objects = LoadPlugInClasses(attributeType, attributePropertyName, filterPropertyValue);

            // More than one match is treated as ambiguous and returns null, the same result as no
            // match.
            if (objects.Length > 1)
            {
                return null;
            }
            else if (objects.Length == 1)
            {
                return objects[0];
            }

            return null;
        }
        #endregion

        /// <summary>
        /// The instances created here are discarded, so this is useful only for constructor side
        /// effects.
        /// </summary>
        public void InstantiatePlugIns(Type attributeType)
        {
            List<Type> plugIns;
            if (m_plugIns.TryGetValue(attributeType, out plugIns))
            {
                foreach (var plugIn in plugIns)
                {
                    InstantiatePlugIn(plugIn);
                }
            }
        }

        public string ActiveProduct
        {
            get { return m_activeProduct; }
        }
    }
}
