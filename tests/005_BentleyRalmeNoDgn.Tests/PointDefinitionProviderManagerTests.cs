using Bentley.RalmeNo.Dgn;
using Xunit;

namespace BentleyRalmeNoDgn.Tests
{
    // The registry of custom point-definition providers, the one job of the DGN layer that runs without the host's
    // natives: a provider is found by its id, a later registration under the id replaces it, unregistering drops
    // whatever the id holds.
    public class PointDefinitionProviderManagerTests
    {
        private class ChordProvider : PointDefinitionProvider
        {
            public override unsafe void CreatePoint(Bentley.DgnPlatform.EditElementHandle* hand, PointDefinition value)
            {
            }
        }

        [Fact]
        public void ProvidersAreRegisteredReplacedAndDroppedById()
        {
            PointDefinitionProviderManager manager = PointDefinitionProviderManager.Instance;
            ChordProvider first = new ChordProvider();
            ChordProvider second = new ChordProvider();

            manager.RegisterProvider(41u, first);
            manager.RegisterProvider(41u, second);
            Assert.Same(second, manager.GetProvider(41u));

            manager.UnregisterProvider(41u, first);
            Assert.Null(manager.GetProvider(41u));
        }
    }
}
