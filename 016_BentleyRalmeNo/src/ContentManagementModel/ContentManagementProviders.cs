/*
 * Keeps one shared registry of content-management providers so that other code can register them
 * and later look them up or list them. Object settings and geometry aspect providers are stored by
 * their DomainClass Type. Annotation definition, annotation group and label definition providers
 * are stored by Name, and members can be added to a registered provider through
 * IApplicationAnnotationDefinitionHost. The Get...RestrictedCategories methods turn the registered
 * providers into HardcodedCategory records at call time, so they reflect only providers registered
 * before the call. A small map also swaps icon names for read-only variants and falls back to the
 * name itself.
 */
using Bentley.RalmeNo.Objects;
using Bentley.DgnPlatformNET.FileIO;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Bentley.RalmeNo.Graphics;
using Bentley.RalmeNo.Objects.Reporting;
using Bentley.DgnPlatformNET;
using Bentley.RalmeNo.Graphics.Annotation;

namespace Bentley.RalmeNo.ContentManagementModel
{
    /// <summary>
    /// Container class for all registered providers.
    /// </summary>
    public class ContentManagementProviders
    {
        /// <summary>
        /// Created on the first read of Instance, so every caller works with this one object and
        /// the maps below.
        /// </summary>
        private static ContentManagementProviders s_instance;
        /// <summary>
        /// Category lists from nested registrations, keyed by group name. A later registration
        /// under the same group name replaces the earlier list.
        /// </summary>
        private IDictionary<string, List<ApplicationObjectSettingsProvider.HardcodedCategory>> m_nestedAppObjectSettingsProviderProviders = new Dictionary<string, List<ApplicationObjectSettingsProvider.HardcodedCategory>>();
        /// <summary>
        /// Flat list of nested providers, searched by Type and included in listings. Registrations
        /// only append to it, so a provider registered twice appears twice.
        /// </summary>
        private IList<ApplicationObjectSettingsProvider> m_searchListOfNestedAppObjectSettingsProviderProviders = new List<ApplicationObjectSettingsProvider>();
        /// <summary>
        /// Top-level object settings providers keyed by their exact DomainClass. Registering a
        /// second provider for the same Type replaces the first.
        /// </summary>
        private IDictionary<Type, ApplicationObjectSettingsProvider> m_appObjectSettingsProviderProviders = new Dictionary<Type, ApplicationObjectSettingsProvider>();
        /// <summary>
        /// Annotation definition, group and label providers are keyed by Name. The
        /// Register...Member methods can reach a provider only through this name.
        /// </summary>
        private IDictionary<string, ApplicationAnnotationDefinitionProvider> m_appAnnotationDefinitionsProviderProviders = new Dictionary<string, ApplicationAnnotationDefinitionProvider>();
        private IDictionary<string, ApplicationAnnotationGroupProvider> m_appAnnotationGroupsProviderProviders = new Dictionary<string, ApplicationAnnotationGroupProvider>();
        private IDictionary<string, ApplicationLabelDefinitionProvider> m_appLabelDefinitionsProviderProviders = new Dictionary<string, ApplicationLabelDefinitionProvider>();
        /// <summary>
        /// Keyed by DomainClass, but lookups through GetCorrectProvider also walk up base types,
        /// unlike the object settings map.
        /// </summary>
        private IDictionary<Type, GeometryAspectProvider> m_geometryAspectProviders = new Dictionary<Type, GeometryAspectProvider>();
        /// <summary>
        /// Maps an icon name to its read-only counterpart. GetReadOnlyIcon returns the input
        /// unchanged when there is no entry.
        /// </summary>
        private IDictionary<string, string> m_readOnlyIconNames = new Dictionary<string, string>();

        // Hide default construct
        private ContentManagementProviders()
        {
            // Seeds one default mapping. RegisterReadOnlyIconNames assigns through the same
            // indexer, so it can overwrite this entry.
            m_readOnlyIconNames[@"FolderOpen"] = @"MissingFolderOpen";
        }

        /// <summary>
        /// Singleton instance
        /// </summary>
        public static ContentManagementProviders Instance
        {
            get
            {
                // The first read constructs the instance, which runs the constructor's icon
                // seeding. Every later read returns that same object.
                if (s_instance == null)
                {
                    s_instance = new ContentManagementProviders();
                }
                return s_instance;
            }
        }

        /// <summary>
        /// Registers nested object settings providers
        /// </summary>
        /// <param name="groupName"></param>
        /// <param name="providerList"></param>
        /// <param name="searchableProviders"></param>
        public void RegisterNestedApplicationObjectSettingsProvider(string groupName, List<ApplicationObjectSettingsProvider.HardcodedCategory> providerList, List<ApplicationObjectSettingsProvider> searchableProviders)
        {
            // Indexer assignment overwrites any list already stored for groupName instead of
            // merging with it.
            m_nestedAppObjectSettingsProviderProviders[groupName] = providerList;
            // The searchable providers are appended to the shared search list whatever groupName
            // is. Replacing a group's list does not remove providers added for that group earlier.
            // Once added, they become visible to GetApplicationObjectSettingsProvider,
            // GetListOfApplicationObjectSettingsProviders and
            // DoesObjectSettingsProvidersAllowNoFeatureDefinition.
            foreach (ApplicationObjectSettingsProvider appObjSettProvider in searchableProviders)
            {
                m_searchListOfNestedAppObjectSettingsProviderProviders.Add(appObjSettProvider);
            }
        }

        /// <summary>
        /// registers object Setting Providers
        /// </summary>
        /// <param name="appObjectSettingsProvider"></param>
        public void RegisterApplicationObjectSettingsProvider(ApplicationObjectSettingsProvider appObjectSettingsProvider)
        {
            // Stored under the provider's own DomainClass, so later lookups must use that exact
            // Type to hit this map.
            m_appObjectSettingsProviderProviders[appObjectSettingsProvider.DomainClass] = appObjectSettingsProvider;
        }

        /// <summary>
        /// registers Application AnnotationDefinitionProvider
        /// </summary>
        public void RegisterApplicationAnnotationDefinitionProvider(ApplicationAnnotationDefinitionProvider appAnnotationDefinitionProvider)
        {
            // Stored under the provider's Name, which
            // RegisterApplicationAnnotationDefinitionMember later uses as owningCategoryName.
            m_appAnnotationDefinitionsProviderProviders[appAnnotationDefinitionProvider.Name] = appAnnotationDefinitionProvider;
        }

        /// <summary>
        /// registers Annotation Definition Member
        /// </summary>
        /// <param name="owningCategoryName"></param>
        /// <param name="newMember"></param>
        /// <returns></returns>
        public bool RegisterApplicationAnnotationDefinitionMember(string owningCategoryName, Tuple<string, SchemaNameClassNamePair> newMember)
        {
            ApplicationAnnotationDefinitionProvider owningProvider;
            // Returns false when no definition provider has this name. Otherwise the result
            // depends on whether the provider can host members.
            if (!m_appAnnotationDefinitionsProviderProviders.TryGetValue(owningCategoryName, out owningProvider))
                return false;

            // Only providers that implement IApplicationAnnotationDefinitionHost accept extra
            // members. The tuple's Item1 and Item2 become the two Register arguments, and the
            // host's own result is passed back.
            if (owningProvider is IApplicationAnnotationDefinitionHost)
                return (owningProvider as IApplicationAnnotationDefinitionHost).Register(newMember.Item1, newMember.Item2);

            return false;
        }

        /// <summary>
        /// registers Application AnnotationGroupProvider
        /// </summary>
        public void RegisterApplicationAnnotationGroupProvider(ApplicationAnnotationGroupProvider appAnnotationGroupProvider)
        {
            // Stored under the provider's Name, which RegisterApplicationAnnotationGroupMember
            // uses to find it.
            m_appAnnotationGroupsProviderProviders[appAnnotationGroupProvider.Name] = appAnnotationGroupProvider;
        }

        /// <summary>
        /// registers Annotation Group Member
        /// </summary>
        /// <param name="owningCategoryName"></param>
        /// <param name="newMember"></param>
        /// <returns></returns>
        public bool RegisterApplicationAnnotationGroupMember(string owningCategoryName, Tuple<string, SchemaNameClassNamePair> newMember)
        {
            ApplicationAnnotationGroupProvider owningProvider;
            // Works like the definition case but searches the group map. Group providers are also
            // checked against IApplicationAnnotationDefinitionHost.
            if (!m_appAnnotationGroupsProviderProviders.TryGetValue(owningCategoryName, out owningProvider))
                return false;

            // Returns false for a group provider that does not implement the host interface.
            if (owningProvider is IApplicationAnnotationDefinitionHost)
                return (owningProvider as IApplicationAnnotationDefinitionHost).Register(newMember.Item1, newMember.Item2);

            return false;
        }

        /// <summary>
        /// registers Application LabelDefinitionProvider
        /// </summary>
        public void RegisterApplicationLabelDefinitionProvider(ApplicationLabelDefinitionProvider appLabelDefinitionProvider)
        {
            // Stored under the provider's Name, which RegisterApplicationLabelDefinitionMember
            // uses to find it.
            m_appLabelDefinitionsProviderProviders[appLabelDefinitionProvider.Name] = appLabelDefinitionProvider;
        }

        /// <summary>
        /// registers Application LabelDefinition Member
        /// </summary>
        /// <param name="owningCategoryName"></param>
        /// <param name="newMember"></param>
        /// <returns></returns>
        public bool RegisterApplicationLabelDefinitionMember(string owningCategoryName, Tuple<string, SchemaNameClassNamePair> newMember)
        {
            ApplicationLabelDefinitionProvider owningProvider;
            // Works like the definition case but searches the label map, with the same false
            // results for an unknown name or a non-host provider.
            if (!m_appLabelDefinitionsProviderProviders.TryGetValue(owningCategoryName, out owningProvider))
                return false;

            if (owningProvider is IApplicationAnnotationDefinitionHost)
                return (owningProvider as IApplicationAnnotationDefinitionHost).Register(newMember.Item1, newMember.Item2);

            return false;
        }

        /// <summary>
        /// registers Read Only Icon Names
        /// </summary>
        public void RegisterReadOnlyIconNames(string iconName, string readOnlyIconName)
        {
            // Overwrites any earlier mapping for iconName, including the one seeded in the
            // constructor.
            m_readOnlyIconNames[iconName] = readOnlyIconName;
        }

        /// <summary>
        /// returns a Read Only Icon
        /// </summary>
        public string GetReadOnlyIcon(string iconName)
        {
            // Example: with only the constructor's entry, "FolderOpen" yields "MissingFolderOpen",
            // while any other name comes back as given.
            if (m_readOnlyIconNames.ContainsKey(iconName))
                return m_readOnlyIconNames[iconName];
            return iconName;
        }

        /// <summary>
        /// Returns restricted Object settings provider Categories
        /// </summary>
        /// <param name="restrictedCategories">Dictionary grouped by folder in db for restricted categories</param>
        public void GetNestedApplicationObjectSettingsProviderRestrictedCategories(out IDictionary<string, List<ApplicationObjectSettingsProvider.HardcodedCategory>> restrictedCategories)
        {
            // Hands out the live field itself rather than a copy. Changes the caller makes to it
            // show up in this registry, and later registrations show up in the caller's reference.
            restrictedCategories = m_nestedAppObjectSettingsProviderProviders;
        }

        /// <summary>
        /// Returns restricted Object settings provider Categories
        /// </summary>
        /// <param name="restrictedCategories">Dictionary grouped by category name for restricted categories</param>
        public void GetApplicationObjectSettingsProviderRestrictedCategories(out List<ApplicationObjectSettingsProvider.HardcodedCategory> restrictedCategories)
        {
            // A new list is built on every call, with one entry per top-level provider. Providers
            // held only in the nested search list are not included.
            restrictedCategories = new List<ApplicationObjectSettingsProvider.HardcodedCategory>();
            foreach (ApplicationObjectSettingsProvider appObjSettProvider in m_appObjectSettingsProviderProviders.Values)
            {
                //List of categories to be sutcategories
                if (appObjSettProvider.Subcategories.Count > 0)
                {
                    // Providers with subcategories get the six-argument constructor, which takes a
                    // target and two subcategory lists, and DisplayName is then set through the
                    // initializer.
                    List<string> answer4sub = appObjSettProvider.Subcategories;
                    // The hardcoded list is used only when its count equals the Subcategories
                    // count. For example, 3 against 3 passes HardcodedSubcategories, while 2
                    // against 3 passes the Subcategories list for both arguments.
                    List<string> deletebysubcategories = appObjSettProvider.HardcodedSubcategories.Count == appObjSettProvider.Subcategories.Count ?
                        appObjSettProvider.HardcodedSubcategories : answer4sub;

                    restrictedCategories.Add(
                        new ApplicationObjectSettingsProvider.HardcodedCategory(
                            appObjSettProvider.Name,
                            appObjSettProvider.SubcategoriesTarget,
                            answer4sub, // subcategories in DB
                            deletebysubcategories, // subcategories present in hardcoded setting
                            appObjSettProvider.IconName,
                            appObjSettProvider.CategoryOrder
                        )
                        { DisplayName = appObjSettProvider.DisplayName }
                    );
                }
                else // just adding directly those categories that has no subcategories
                {
                    // Providers without subcategories get the five-argument constructor. Display
                    // name goes in directly and the last argument is false.
                    restrictedCategories.Add(new ApplicationObjectSettingsProvider.HardcodedCategory(appObjSettProvider.Name, appObjSettProvider.DisplayName, appObjSettProvider.IconName, appObjSettProvider.CategoryOrder, false));
                }
            }
        }

        /// <summary>
        /// Builds category entries for geometry aspect providers much as for object settings. The
        /// differences are that the Subcategories list is always passed for both list arguments,
        /// and a provider without subcategories is skipped when its Name is null or empty.
        /// </summary>
        public void GetApplicationGeometryAspectsProviderRestrictedCategories(out List<ApplicationObjectSettingsProvider.HardcodedCategory> restrictedCategories)
        {
            restrictedCategories = new List<ApplicationObjectSettingsProvider.HardcodedCategory>();
            foreach (GeometryAspectProvider geomProvider in m_geometryAspectProviders.Values)
            {
                //List of categories to be sutcategories
                if (geomProvider.Subcategories.Count > 0)
                {
                    List<string> answer4sub = geomProvider.Subcategories;

                    restrictedCategories.Add(
                        new ApplicationObjectSettingsProvider.HardcodedCategory(
                            geomProvider.Name,
                            geomProvider.SubcategoriesTarget,
                            answer4sub, // subcategories in DB
                            answer4sub,//select correct subcategories
                            geomProvider.IconName,
                            geomProvider.CategoryOrder
                        )
                        { DisplayName = geomProvider.DisplayName }
                    );
                }
                else if (!string.IsNullOrEmpty(geomProvider.Name)) // just adding directly those categories that has no subcategories
                {
                    // A nameless provider without subcategories adds nothing, so the result can
                    // hold fewer entries than there are registered providers.
                    restrictedCategories.Add(new ApplicationObjectSettingsProvider.HardcodedCategory(geomProvider.Name, geomProvider.DisplayName, geomProvider.IconName, geomProvider.CategoryOrder, false));
                }
            }
        }



        /// <summary>
        /// Returns restricted annotation definition provider categories
        /// </summary>
        /// <param name="restrictedCategories">Dictionary grouped by folder path in db for restricted categories</param>
        public void GetApplicationAnnotationDefinitionProviderRestrictedCategories(out List<ApplicationAnnotationDefinitionProvider.HardcodedCategory> restrictedCategories)
        {
            // Adds one entry per annotation definition provider, whether or not it has
            // subcategories.
            restrictedCategories = new List<ApplicationAnnotationDefinitionProvider.HardcodedCategory>();
            foreach (ApplicationAnnotationDefinitionProvider appAnnotationDefinitionProvider in m_appAnnotationDefinitionsProviderProviders.Values)
            {
                List<string> allCategories = appAnnotationDefinitionProvider.Subcategories;
                // The provider's own Name is inserted at index 0 of the list Subcategories
                // returns. For Name "A" and subcategories [x, y], the entry carries [A, x, y].
                allCategories.Insert(0, appAnnotationDefinitionProvider.Name);
                restrictedCategories.Add(new ApplicationAnnotationDefinitionProvider.HardcodedCategory(appAnnotationDefinitionProvider.Name, appAnnotationDefinitionProvider.SubcategoriesTarget, allCategories, appAnnotationDefinitionProvider.IconName, appAnnotationDefinitionProvider.CategoryOrder));
            }
        }

        /// <summary>
        /// Returns restricted annotation category provider categories
        /// </summary>
        /// <param name="restrictedCategories">Dictionary grouped folder path in db for restricted categories</param>
        public void GetApplicationAnnotationGroupProviderRestrictedCategories(out List<ApplicationAnnotationGroupProvider.HardcodedCategory> restrictedCategories)
        {
            // Adds one entry per annotation group provider, built the same way as for annotation
            // definitions.
            restrictedCategories = new List<ApplicationAnnotationGroupProvider.HardcodedCategory>();
            foreach (ApplicationAnnotationGroupProvider appAnnotationGroupProvider in m_appAnnotationGroupsProviderProviders.Values)
            {
                List<string> allCategories = appAnnotationGroupProvider.Subcategories;
                // Puts the group's Name in front of its subcategories, so a group with no
                // subcategories still yields a one-item list holding its own name.
                allCategories.Insert(0, appAnnotationGroupProvider.Name);
                restrictedCategories.Add(new ApplicationAnnotationGroupProvider.HardcodedCategory(appAnnotationGroupProvider.Name, appAnnotationGroupProvider.SubcategoriesTarget, allCategories, appAnnotationGroupProvider.IconName, appAnnotationGroupProvider.CategoryOrder));
            }
        }

        /// <summary>
        /// Returns restricted label definition provider categories
        /// </summary>
        /// <param name="restrictedCategories">Dictionary grouped by folder path in db for restricted categories</param>
        public void GetApplicationLabelDefinitionProviderRestrictedCategories(out List<ApplicationLabelDefinitionProvider.HardcodedCategory> restrictedCategories)
        {
            // Adds one entry per label definition provider, built the same way as for annotation
            // definitions and groups.
            restrictedCategories = new List<ApplicationLabelDefinitionProvider.HardcodedCategory>();
            foreach (ApplicationLabelDefinitionProvider appLabelDefinitionProvider in m_appLabelDefinitionsProviderProviders.Values)
            {
                List<string> allCategories = appLabelDefinitionProvider.Subcategories;
                // Puts the provider's Name at index 0 before the list is handed to the
                // HardcodedCategory constructor.
                allCategories.Insert(0, appLabelDefinitionProvider.Name);
                restrictedCategories.Add(new ApplicationLabelDefinitionProvider.HardcodedCategory(appLabelDefinitionProvider.Name, appLabelDefinitionProvider.SubcategoriesTarget, allCategories, appLabelDefinitionProvider.IconName, appLabelDefinitionProvider.CategoryOrder));
            }
        }

        /// <summary>
        /// Registers geometry aspect providers
        /// </summary>
        /// <param name="geometryAspectProvider"></param>
        public void RegisterGeometryAspectProvider(GeometryAspectProvider geometryAspectProvider)
        {
            // Keyed by the exact DomainClass. A later registration for the same Type replaces the
            // earlier one, and base types are matched only at lookup time.
            m_geometryAspectProviders[geometryAspectProvider.DomainClass] = geometryAspectProvider;
        }

        /// <summary>
        /// Finds proper GeometryAspectProvider depending on type
        /// </summary>
        /// <param name="searchDictonary"></param>
        /// <param name="domainClass"></param>
        /// <returns>the correct GeometryAspectProvider</returns>
        GeometryAspectProvider GetCorrectProvider(IDictionary<Type, GeometryAspectProvider> searchDictonary, Type domainClass)
        {
            // Walks from domainClass up the BaseType chain and returns the provider of the nearest
            // type that has one. For example, with a provider only for B, a request for C (derived
            // from B) misses on C and hits on B. The walk stops after typeof(object) has been
            // checked and returns null when no type in the chain is registered.
            for (Type t = domainClass; ; t = t.BaseType)
            {
                if (searchDictonary.ContainsKey(t))
                {
                    return searchDictonary[t];
                }
                if (t == typeof(object))
                {
                    break;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns app Settings provider
        /// </summary>
        /// <param name="domainClass"></param>
        /// <returns>ApplicationObjectSettingsProvider</returns>
        public ApplicationObjectSettingsProvider GetApplicationObjectSettingsProvider(Type domainClass)
        {
            // A null Type returns null before any dictionary access, because Dictionary does not
            // accept a null key.
            if (null == domainClass)
                return null;

            // An exact Type match in the top-level map wins. Unlike geometry aspects, base types
            // are not searched here.
            if (m_appObjectSettingsProviderProviders.ContainsKey(domainClass))
            {
                return m_appObjectSettingsProviderProviders[domainClass];
            }
            // Falls back to the nested search list and returns the first provider, in registration
            // order, whose DomainClass is exactly domainClass.
            foreach (ApplicationObjectSettingsProvider nestedAppObjSettingsProvider in m_searchListOfNestedAppObjectSettingsProviderProviders)
            {
                if (nestedAppObjSettingsProvider.DomainClass == domainClass)
                {
                    return nestedAppObjSettingsProvider;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns geometry aspect provider
        /// </summary>
        /// <param name="domainClass"></param>
        /// <returns>GeometryAspectProvider</returns>
        public GeometryAspectProvider GetGeometryAspectProvider(Type domainClass)
        {
            // Unlike the object settings lookup, this one can return a provider registered for a
            // base type of domainClass.
            return GetCorrectProvider(m_geometryAspectProviders, domainClass);
        }

        /// <summary>
        /// Returns list of all ApplicationObjectSettingsProviders
        /// </summary>
        /// <returns></returns>
        public ICollection<ApplicationObjectSettingsProvider> GetListOfApplicationObjectSettingsProviders()
        {
            // Top-level providers come first, then nested ones in registration order. The result
            // is a new list, so adding to it registers nothing.
            List<ApplicationObjectSettingsProvider> list = new List<ApplicationObjectSettingsProvider>(m_appObjectSettingsProviderProviders.Values);
            foreach (ApplicationObjectSettingsProvider nestedAppObjSettingsProvider in m_searchListOfNestedAppObjectSettingsProviderProviders)
            {
                list.Add(nestedAppObjSettingsProvider);
            }
            return list;
        }

        /// <summary>
        /// Returns a list of all Geometry Aspect Providers
        /// </summary>
        /// <returns></returns>
        public ICollection<GeometryAspectProvider> GetListOfGeometryAspectProviders()
        {
            // Copies the current values, so a list already returned does not change with later
            // registrations.
            return new List<GeometryAspectProvider>(m_geometryAspectProviders.Values);
        }

        /// <summary>
        /// Returns a list of all AnnotationGroup Providers
        /// </summary>
        /// <returns></returns>
        public ICollection<ApplicationAnnotationGroupProvider> GetListOfAnnotationGroupProviders()
        {
            // Copies the group providers' current values into a new list.
            return new List<ApplicationAnnotationGroupProvider>(m_appAnnotationGroupsProviderProviders.Values);
        }

        /// <summary>
        /// Returns a list of all AnnotationDefinition Providers
        /// </summary>
        /// <returns></returns>
        public ICollection<ApplicationAnnotationDefinitionProvider> GetListOfAnnotationDefinitionProviders()
        {
            // Copies the annotation definition providers' current values into a new list.
            return new List<ApplicationAnnotationDefinitionProvider>(m_appAnnotationDefinitionsProviderProviders.Values);
        }

        /// <summary>
        /// Returns a list of all LabelDefinition Providers
        /// </summary>
        /// <returns></returns>
        public ICollection<ApplicationLabelDefinitionProvider> GetListOfLabelDefinitionProviders()
        {
            // Copies the label definition providers' current values into a new list.
            return new List<ApplicationLabelDefinitionProvider>(m_appLabelDefinitionsProviderProviders.Values);
        }

        /// <summary>
        /// If some object settings providers explicitly requires this domain class to be supported even if without feature definition specified, then returns TRUE
        /// </summary>
        /// <param name="domainClass"></param>
        /// <returns></returns>
        public bool DoesObjectSettingsProvidersAllowNoFeatureDefinition(Type domainClass)
        {           
            // With no providers registered at all, every domain class is allowed.
            if (m_appObjectSettingsProviderProviders.Count == 0 && m_searchListOfNestedAppObjectSettingsProviderProviders.Count == 0)
                return true;

            // A provider matches when its DomainClass equals domainClass or derives from it. For
            // example, asking about a base type returns true if any provider for a derived type
            // sets AllowNoFeatureDefinition. The first match with that flag set ends the search.
            foreach (ApplicationObjectSettingsProvider appObjectSettingsProvider in m_appObjectSettingsProviderProviders.Values)
            {
                if (appObjectSettingsProvider.DomainClass == domainClass || appObjectSettingsProvider.DomainClass.IsSubclassOf(domainClass))
                {
                    if (appObjectSettingsProvider.AllowNoFeatureDefinition)
                        return true;
                }
            }
            // The nested search list is then checked by the same rule, so a nested provider can
            // allow a class that no top-level provider allows.
            foreach (ApplicationObjectSettingsProvider nestedAppObjectSettingsProvider in m_searchListOfNestedAppObjectSettingsProviderProviders)
            {
                if (nestedAppObjectSettingsProvider.DomainClass == domainClass || nestedAppObjectSettingsProvider.DomainClass.IsSubclassOf(domainClass))
                {
                    if (nestedAppObjectSettingsProvider.AllowNoFeatureDefinition)
                        return true;
                }
            }
            // Reached when providers exist but no matching provider sets the flag, including when
            // no provider matches at all.
            return false;
        }
    }
}
