/*
 * Gives one shared access point to repository connections and to services that a host registers.
 * Hosts register static delegates for object-key lookup, custom-field classes and paths, and
 * native property values. The instance methods call the delegate, or return null or do nothing
 * when none is registered. Initialize stores the RuleProcessor that later GetActive and GetWorking
 * calls pass on to the connections. GetManager finds the persistence manager by reflection on
 * first use and keeps it once found.
 */
using System;
using System.Collections.Generic;
using Bentley.ECSystem.Repository;
using Bentley.ECObjects.Schema;
using Bentley.Civil.Utilities;
using System.Configuration;
using System.Reflection;

namespace Bentley.RalmeNo.Objects.DataAccess
{
    public class RepositoryConnectionManager
    {
        /// <summary>
        /// The host supplies these delegates so that this layer can reach element data it does not
        /// read itself.
        /// </summary>
        public delegate ObjectKey DelegateECObjectKeyGetter(object element);
        public delegate object DelegatePropertyValueGetter(IntPtr elemRef, ref object val, string pathway);
        public delegate void CustomFieldECClassesAndTreePathsGetter(ref List<List<string>> paths, ref List<ECClass> classes); 


        /// <summary>
        /// Static, so a registration is shared by every caller; registering again overwrites the
        /// previous delegate.
        /// </summary>
        private static DelegateECObjectKeyGetter s_ECObjectkeyGetter;
        private static CustomFieldECClassesAndTreePathsGetter s_CustomFieldECClassesAndTreePathsGetter;
        private static DelegatePropertyValueGetter s_PropertyValueGetter;    

        private static RepositoryConnectionManager s_instance;
        private PersistenceRepositoryManager m_manager;
        private RuleProcessor m_processor;

        public static void RegisterKeyGetter(DelegateECObjectKeyGetter keyGetter) { s_ECObjectkeyGetter = keyGetter; }

        /// <summary>
        /// Returns null when no key getter has been registered.
        /// </summary>
        public ObjectKey GetECObjectKey(object element)
        {
            if (s_ECObjectkeyGetter != null)
            {
                return s_ECObjectkeyGetter(element);
            }

            return null;
        }

        public static void RegisterCustomFieldECClassesAndTreePathsGetter(CustomFieldECClassesAndTreePathsGetter customFieldECClassesAndTreePathsGetter) { s_CustomFieldECClassesAndTreePathsGetter = customFieldECClassesAndTreePathsGetter; }
        /// <summary>
        /// With no registered getter, paths and classes are left exactly as the caller passed them.
        /// </summary>
        public void GetCustomFieldECClassesAndTreePaths(ref List<List<string>> paths, ref List<ECClass> classes)
        {
            if (s_CustomFieldECClassesAndTreePathsGetter != null)
            {
                s_CustomFieldECClassesAndTreePathsGetter(ref paths, ref classes);
            }
        }

        public static void RegisterPropertyNativeValue(DelegatePropertyValueGetter propValGetter) { s_PropertyValueGetter = propValGetter; }
        /// <summary>
        /// ret is passed through by reference to the registered getter; with no getter, ret is
        /// untouched and the result is null.
        /// </summary>
        public object RetrievePropertyNativeValue(IntPtr elementRef, ref object ret, string pathway)
        {
            if (s_PropertyValueGetter != null)
            {
                return s_PropertyValueGetter(elementRef, ref ret, pathway);
            }
            return null;
        }

        public static RepositoryConnectionManager Instance
        {
            get
            {
                if (s_instance == null)
                {
                    s_instance = new RepositoryConnectionManager();
                }

                return s_instance;
            }
        }

        /// <summary>
        /// Until this runs, m_processor is null and the GetActive and GetWorking overloads that
        /// pass it hand on null.
        /// </summary>
        public void Initialize(RuleProcessor processor)
        {
            m_processor = processor;
        }

        /// <summary>
        /// Re-points the single shared active connection at the model, so every caller that holds
        /// it sees the change.
        /// </summary>
        public RepositoryConnection GetActive(ActiveModel model)
        {
            ActiveRepositoryConnection repositoryConnection = ActiveRepositoryConnection.Instance;
            repositoryConnection.SetRepository(model, m_processor);
            return repositoryConnection;
        }

        /// <summary>
        /// Returns the shared active connection without changing its repository.
        /// </summary>
        public RepositoryConnection GetActive()
        {
            return ActiveRepositoryConnection.Instance;
        }

        /// <summary>
        /// Unlike the other GetWorking overloads, this one passes no rule processor.
        /// </summary>
        public RepositoryConnection GetWorking(ActiveModel model)
        {
            return WorkingRepositoryConnection.Create(model);
        }

        public RepositoryConnection GetWorking(ActiveModel model, bool readOnly)
        {
            return WorkingRepositoryConnection.Create(model, readOnly, m_processor);
        }

        public RepositoryConnection GetWorking(string filePath, string modelName)
        {
            return WorkingRepositoryConnection.Create(filePath, modelName, m_processor);
        }

        /// <summary>
        /// Like GetActive(model), but repoints the same shared connection at a file path.
        /// </summary>
        public RepositoryConnection GetActive(string filePath)
        {
            ActiveRepositoryConnection repositoryConnection = ActiveRepositoryConnection.Instance;
            repositoryConnection.SetRepository(filePath, m_processor);
            return repositoryConnection;
        }

        /// <summary>
        /// The result is cached only once a manager is found. While it stays null, every call scans
        /// again.
        /// </summary>
        internal PersistenceRepositoryManager GetManager()
        {
            if (m_manager == null)
            {
                // Try to find a manager class in the DataAccess dll.
                string customAssemblyName = ConfigurationManager.AppSettings["BentleyCivilObjectsDataConnectionAssemblyName"];
                // The app setting, when present and non-empty, replaces the default assembly name.
                if (string.IsNullOrEmpty(customAssemblyName))
                    customAssemblyName = "Bentley.RalmeNo.Model.DataAccess.DgnEC.4.0, Version=1.0.0.0, Culture=neutral";
                // A failure to load the assembly, to list its types or in GetInstance leaves the
                // manager null instead of throwing.
                try
                {
                    Type[] types = Assembly.Load(customAssemblyName).GetTypes();
                    foreach (Type t in types)
                    {
                        // IsSubclassOf excludes PersistenceRepositoryManager itself. The first
                        // subclass with a public parameterless GetInstance wins, and the loop
                        // stops there.
                        if (t.IsSubclassOf(typeof(PersistenceRepositoryManager)))
                        {
                            MethodInfo method = t.GetMethod("GetInstance", Type.EmptyTypes);
                            if (method != null)
                            {
                                // The target argument is ignored when GetInstance is static; the
                                // returned object is cast to the manager type.
                                m_manager = (PersistenceRepositoryManager)method.Invoke(t, null);
                                break;
                            }
                        }
                    }
                }
                catch (System.Exception) { m_manager = null; }
            }

            return m_manager;
        }
    }
}
