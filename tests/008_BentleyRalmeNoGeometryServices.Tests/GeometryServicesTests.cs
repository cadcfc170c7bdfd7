/*
 * Tests the geometry repository services with a test provider for ".xyz" files and a test handler
 * provider. Connections are opened and closed through a connection service. That service is either
 * the shared one from the factory, where the test expects the provider to be reachable by its
 * plug-in id, or a private one built over an explicit provider list. The provider keeps its open
 * connections in a list that the service reads back. Further tests cover how policies are
 * completed from defaults, how a handler is picked among providers, and how the AllowEditing
 * option travels through connection info and an identifier's extended data.
 */
using System;
using System.Collections.Generic;
using Bentley.Collections;
using Bentley.ECSystem;
using Bentley.ECSystem.Extensibility;
using Bentley.ECSystem.Repository;
using Bentley.RalmeNo.Geometry.Services;
using Bentley.RalmeNo.ResourceManager;
using Xunit;

namespace Bentley.RalmeNo.Geometry.Services.Tests
{
    /// <summary>A repository connection the test provider opens.</summary>
    public class TestConnection : GeometryRepositoryConnection
    {
        /// <summary>
        /// Keeps the connection info given to Open, which may be null, so tests can see what the
        /// service passed along.
        /// </summary>
        public TestConnection(GeometryRepositoryIdentifier identifier, ConnectionInfo info) : base(identifier)
        {
            Info = info;
        }

        public ConnectionInfo Info { get; }
    }

    /// <summary>Labels of the file types the test provider knows.</summary>
    public class TestLocalizer : IStringLocalizer
    {
        public string GetLocalizedString(string key)
        {
            // Only XYZ_FILES has a label; any other key is returned unchanged.
            return key == "XYZ_FILES" ? "XYZ geometry" : key;
        }
    }

    /// <summary>A plug-in over ".xyz" files, found by the EC system as an extension; it allows creating and leaves
    /// opening to the service's default.</summary>
    [ECExtension]
    public class TestProvider : GeometryRepositoryConnectionProvider
    {
        public const string PluginID = "TestGeometry";
        /// <summary>
        /// Open connections, added by Open and removed by Close; both GetOpenConnections overloads
        /// read from this list.
        /// </summary>
        public readonly List<GeometryRepositoryConnection> Connections = new List<GeometryRepositoryConnection>();

        public TestProvider() : this(PluginID)
        {
        }

        public TestProvider(string pluginID)
            : base(pluginID, "Test geometry", 1, 0, new Dictionary<string, string> { { ".xyz", "XYZ_FILES" } }, new TestLocalizer())
        {
        }

        public override GeometryRepositoryConnection Open(string location, IExtendedParameters extendedParameters)
        {
            return Open(location, null, extendedParameters);
        }

        public override GeometryRepositoryConnection Open(string location, ConnectionInfo connectionInfo, IExtendedParameters extendedParameters)
        {
            var connection = new TestConnection(GetIdentifier(location, extendedParameters), connectionInfo);
            Connections.Add(connection);
            return connection;
        }

        public override void Close(GeometryRepositoryConnection connection, IExtendedParameters extendedParameters)
        {
            Connections.Remove(connection);
        }

        public override GeometryRepositoryIdentifier GetIdentifier(string location, IExtendedParameters extendedParameters)
        {
            return new GeometryRepositoryIdentifier(GeometryIdentifier.ECPluginID, location);
        }

        public override ICollection<GeometryRepositoryIdentifier> GetKnownGeometryRepositories(IExtendedParameters extendedParameters)
        {
            return new List<GeometryRepositoryIdentifier>();
        }

        public override ICollection<GeometryRepositoryConnection> GetOpenConnections(IExtendedParameters extendedParameters)
        {
            // Returns the provider's own list rather than a copy.
            return Connections;
        }

        public override ICollection<GeometryRepositoryConnection> GetOpenConnections(GeometryRepositoryIdentifier id, IExtendedParameters extendedParameters)
        {
            // Matches by location alone; the plug-in id of the given identifier is not compared.
            return Connections.FindAll(c => c.GeometryRepositoryIdentifier.Location == id.Location);
        }

        public override void GetProviderPolicy(GeometryRepositoryConnectionServicePolicy policy, ICollection<string> policyAssertions, IExtendedParameters extendedParameters)
        {
            // Sets only Creatable; the policy test expects Openable, left unset here, to come out
            // false from the service's default.
            policy.Creatable = new PolicyAssertion(true);
        }
    }

    public class RepositoryConnectionServiceTests
    {
        [Fact]
        public void ServiceLeadOpensWithTheExtensionProviderAndCloses()
        {
            GeometryRepositoryConnectionService service = GeometryRepositoryConnectionServiceFactory.GetService();
            // The factory's shared service is the same object on each call.
            Assert.Same(service, GeometryRepositoryConnectionServiceFactory.GetService());

            GeometryRepositoryConnection connection = service.Open(TestProvider.PluginID, "road.xyz", null);
            Assert.Equal("road.xyz", connection.GeometryRepositoryIdentifier.Location);
            // The provider is reached by its plug-in id on the shared service, and the opened
            // connection shows up among its open connections.
            Assert.Contains(connection, service.GetOpenConnections(TestProvider.PluginID, null));
            // Opened without connection info: the default options go along (editing off).
            ConnectionFieldInfo field = ((TestConnection)connection).Info.GetField("AllowEditing");
            Assert.Equal("No", field.Value);

            service.Close(connection, null);
            // Close goes through to the provider, which removes the connection from its list.
            Assert.DoesNotContain(connection, service.GetOpenConnections(TestProvider.PluginID, null));
        }

        [Fact]
        public void LocationAloneOpensWithTheProviderOfItsExtension()
        {
            GeometryRepositoryConnectionService service = GeometryRepositoryConnectionServiceFactory.GetPrivateService(new List<GeometryRepositoryConnectionProvider> { new TestProvider() });
            // ROAD.XYZ matches the provider's ".xyz" despite the case difference, so the choice of
            // provider by extension is case-insensitive.
            Assert.Equal(TestProvider.PluginID, service.Open(@"c:\data\ROAD.XYZ", null).GeometryRepositoryIdentifier.PluginID);
            // No provider claims ".dgn", and the service returns null rather than throwing.
            Assert.Null(service.Open("road.dgn", null));
            // Naming an unknown plug-in id, on the other hand, throws.
            Assert.Throws<ProviderNotFoundException>(() => service.Open("Other", "road.xyz", null));
        }

        [Fact]
        public void ProviderPolicyIsCompletedFromTheDefault()
        {
            GeometryRepositoryConnectionService service = GeometryRepositoryConnectionServiceFactory.GetPrivateService(new List<GeometryRepositoryConnectionProvider> { new TestProvider() });
            GeometryRepositoryConnectionServicePolicy policy = service.GetProviderPolicy(TestProvider.PluginID, null, null);
            Assert.True(policy.Creatable.Value);
            Assert.False(policy.Openable.Value);
            Assert.Throws<ProviderNotFoundException>(() => service.GetProviderPolicy("Other", null, null));
        }

        [Fact]
        public void NoAssertionsNamedQueriesThemAll()
        {
            GeometryRepositoryConnectionService service = GeometryRepositoryConnectionServiceFactory.GetPrivateService(new List<GeometryRepositoryConnectionProvider> { new TestProvider() });
            // An empty assertion list is treated like none, and the defaults still fill in
            // Openable as false.
            Assert.False(service.GetProviderPolicy(TestProvider.PluginID, null, new string[0]).Openable.Value);
        }

        [Fact]
        public void SecondProviderForTheSamePlugInIsRefused()
        {
            // Both providers share the plug-in id TestGeometry, which the factory refuses.
            Assert.Throws<ArgumentException>(() => GeometryRepositoryConnectionServiceFactory.GetPrivateService(
                new List<GeometryRepositoryConnectionProvider> { new TestProvider(), new TestProvider() }));
        }

        [Fact]
        public void FileFilterListsEachExtensionWithItsLabel()
        {
            // Each extension is paired with its localized label, here "XYZ geometry" for
            // XYZ_FILES, in the form "label (*.xyz)".
            Assert.Equal(",*.xyz, XYZ geometry (*.xyz)", new TestProvider().GetFileFilter());
        }
    }

    /// <summary>A handler over the test connections.</summary>
    public class TestHandler : GeometryHandler
    {
        public override string GetImportGeometryFeatureTrackingID() { return "test"; }
        public override IList<GeometryModel> GetGeometryModels() { return new List<GeometryModel>(); }
        public override GeometryModel GetModel(string name) { return null; }
    }

    /// <summary>Hands a handler for connections of its plug-in only.</summary>
    public class TestHandlerProvider : GeometryHandlerProvider
    {
        private readonly string pluginID;

        public TestHandlerProvider(string pluginID) { this.pluginID = pluginID; }

        public override ECPluginIdentifier GetECPluginIdentifier() { return new ECPluginIdentifier(pluginID, pluginID, 1, 0); }

        public override GeometryHandler GetGeometryHandler(GeometryRepositoryConnection connection, IExtendedParameters extendedParamters)
        {
            // Returns null for connections of other plug-ins, which lets the service move on to
            // the next provider.
            return connection.GeometryRepositoryIdentifier.PluginID == pluginID ? new TestHandler() : null;
        }
    }

    public class GeometryHandlerServiceTests
    {
        [Fact]
        public void HandlerComesFromTheFirstProviderThatHasOne()
        {
            // The provider for Other comes first and gives null for this connection, so the
            // handler must come from the second provider.
            GeometryHandlerService service = GeometryHandlerServiceFactory.GetPrivateService(new List<GeometryHandlerProvider> { new TestHandlerProvider("Other"), new TestHandlerProvider(TestProvider.PluginID) });
            var connection = new TestConnection(new GeometryRepositoryIdentifier(TestProvider.PluginID, "road.xyz"), null);
            Assert.IsType<TestHandler>(service.GetGeometryHandler(connection, null));
            // No provider matches the plug-in id None, so no handler is found.
            Assert.Null(service.GetGeometryHandler(new TestConnection(new GeometryRepositoryIdentifier("None", "road.abc"), null), null));
            Assert.Throws<ArgumentNullException>(() => service.GetGeometryHandler(null, null));
        }
    }

    public class ConnectionOptionsTests
    {
        [Fact]
        public void AllowEditingGoesThroughConnectionInfo()
        {
            var options = new GeometryConnectionOptions { AllowEditing = true };
            ConnectionInfo info = options.ConnectionInfoObject;
            // AllowEditing set to true is stored as the text "Yes".
            Assert.Equal("Yes", info.GetField("AllowEditing").Value);
            Assert.True(new GeometryConnectionOptions(info).AllowEditing);
            Assert.True(options.IsConnectionInfoHasSameValues(info));
            // Default options have editing off, so they differ from info holding "Yes".
            Assert.False(new GeometryConnectionOptions().IsConnectionInfoHasSameValues(info));
            // Lower-case "yes" is not read as true, because the value is compared
            // case-sensitively.
            Assert.False(new GeometryConnectionOptions(new ConnectionInfo { Fields = new[] { new ConnectionFieldInfo { ID = "AllowEditing", Value = "yes" } } }).AllowEditing);
        }

        [Fact]
        public void OptionsAreKeptWithAnIdentifier()
        {
            IExtendable identifier = new GeometryRepositoryIdentifier(TestProvider.PluginID, "road.xyz");
            // Before any options are set, the identifier's extended data gives options with
            // editing off.
            Assert.False(GeometryConnectionOptions.GetOptions(identifier.ExtendedData).AllowEditing);
            GeometryConnectionOptions.SetOptions(identifier.ExtendedDataValueSetter, new GeometryConnectionOptions { AllowEditing = true });
            Assert.True(GeometryConnectionOptions.GetOptions(identifier.ExtendedData).AllowEditing);
        }

        [Fact]
        public void ConnectionFormatOffersNoAndYes()
        {
            ConnectionFormatInfo format = GeometryConnectionOptions.GetConnectionFormat();
            Assert.Equal("Allow Editing", format.Fields[0].DisplayName);
            // "No" comes before "Yes", in the order in which the format lists its values.
            Assert.Equal(new[] { "No", "Yes" }, format.Fields[0].Values);
        }
    }
}
