/*
 * Tests of the content-management provider registry. Stub providers are registered into
 * ContentManagementProviders.Instance and then looked up by domain type. Geometry aspect lookups
 * also match subclasses of the registered domain, while object settings lookups match only the
 * exact type. The restricted category list is built from the registered object settings providers,
 * with their display names and subcategories.
 */
using System;
using System.Collections.Generic;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.Model;
using Bentley.RalmeNo.Objects;
using Bentley.RalmeNo.Objects.RuleManagement;
using Xunit;

namespace BentleyRalmeNo.Tests
{
    // The content-management providers the applications register: geometry aspect providers are found for a domain
    // class through its base classes, object settings providers by their exact domain class, and the fixed categories
    // are listed from the providers.
    public class ContentManagementProvidersTests
    {
        /// <summary>
        /// Empty marker types: DerivedDomain subclasses BaseDomain and OtherDomain is unrelated, so
        /// lookups can be checked through inheritance.
        /// </summary>
        private class BaseDomain { }
        private class DerivedDomain : BaseDomain { }
        private class OtherDomain { }

        /// <summary>
        /// Geometry aspect provider for BaseDomain whose members return fixed values. Only its
        /// registration and lookup are exercised.
        /// </summary>
        private sealed class AspectProvider : GeometryAspectProvider
        {
            public override Type DomainClass { get { return typeof(BaseDomain); } }
            public override Type TargetClass { get { return typeof(BaseDomain); } }
            public override string Description { get { return "aspects"; } }
            public override string ShortDescription { get { return "a"; } }
            public override GeometryAspect CreateGeometryAspect() { return null; }
            public override ApplyGeometryAspectResult ApplyGeometryAspectToObject(IObjectTracker objectSpace, string templatePath, FeaturizedEntity entity, ObjectChangeInfo changeInfo, DependencyCycleInfo info) { return default(ApplyGeometryAspectResult); }
            public override string NameSuffix { get { return ""; } }
            public override IEnumerable<SchemaNameClassNamePair> AnnotationTargetTypes { get { return new SchemaNameClassNamePair[0]; } }
            public override string Name { get { return "Aspects"; } }
            public override string DisplayName { get { return "Aspects"; } }
            public override string XmlName { get { return "Aspects"; } }
            public override string IconName { get { return "icon"; } }
            public override uint CategoryOrder { get { return 1; } }
        }

        /// <summary>
        /// Object settings provider whose domain type, name and subcategories come from the
        /// constructor. Its display name is the name plus " settings", which the category test
        /// reads back.
        /// </summary>
        private sealed class SettingsProvider : ApplicationObjectSettingsProvider
        {
            private readonly List<string> m_subcategories;
            public SettingsProvider(Type domain, string name, params string[] subcategories) { DomainClassValue = domain; NameValue = name; m_subcategories = new List<string>(subcategories); }
            private Type DomainClassValue;
            private string NameValue;
            public override Type DomainClass { get { return DomainClassValue; } }
            public override string Name { get { return NameValue; } }
            public override string DisplayName { get { return NameValue + " settings"; } }
            public override string Description { get { return NameValue; } }
            public override string IconName { get { return "icon"; } }
            public override uint CategoryOrder { get { return 2; } }
            public override IList<Type> GetSupportedEntityTypes() { return new[] { DomainClassValue }; }
            /// <summary>
            /// Returns a new list on each call, so a caller that changes it cannot alter the stored
            /// subcategories.
            /// </summary>
            public override List<string> Subcategories { get { return new List<string>(m_subcategories); } }
        }

        [Fact]
        public void ProvidersAreFoundByDomainClass()
        {
            var providers = ContentManagementProviders.Instance;
            var aspects = new AspectProvider();
            providers.RegisterGeometryAspectProvider(aspects);
            var settings = new SettingsProvider(typeof(BaseDomain), "Base");
            providers.RegisterApplicationObjectSettingsProvider(settings);

            // The aspect provider is found for DerivedDomain through its base class, but not for
            // the unrelated OtherDomain.
            Assert.Same(aspects, providers.GetGeometryAspectProvider(typeof(DerivedDomain)));
            Assert.Null(providers.GetGeometryAspectProvider(typeof(OtherDomain)));
            Assert.Same(settings, providers.GetApplicationObjectSettingsProvider(typeof(BaseDomain)));
            // Settings providers match only the exact domain type, so the derived type finds none.
            // A null type gives null rather than an exception.
            Assert.Null(providers.GetApplicationObjectSettingsProvider(typeof(DerivedDomain)));
            Assert.Null(providers.GetApplicationObjectSettingsProvider(null));
        }

        [Fact]
        public void FixedCategoriesListEachObjectSettingsProvider()
        {
            var providers = ContentManagementProviders.Instance;
            providers.RegisterApplicationObjectSettingsProvider(new SettingsProvider(typeof(OtherDomain), "Plain"));
            providers.RegisterApplicationObjectSettingsProvider(new SettingsProvider(typeof(DerivedDomain), "Nested", "Left", "Right"));

            List<ApplicationObjectSettingsProvider.HardcodedCategory> categories;
            // The categories come back through the out parameter.
            providers.GetApplicationObjectSettingsProviderRestrictedCategories(out categories);

            // Find returns null when no category has the name, so a missing provider makes the
            // following asserts throw.
            var plain = categories.Find(c => c.Name == "Plain");
            var nested = categories.Find(c => c.Name == "Nested");
            Assert.Equal("Plain settings", plain.DisplayName);
            // A provider made without subcategories lists an empty set, while "Nested" keeps
            // "Left" and "Right" in the order given.
            Assert.Empty(plain.Subcategories);
            Assert.Equal(new[] { "Left", "Right" }, nested.Subcategories);
            Assert.Equal("Nested settings", nested.DisplayName);
        }
    }
}
