/*
 * Exercises the process-wide service manager. A loader registered for a service interface supplies
 * the instance, and a later registration for that interface is ignored. An interface with no
 * loader is refused by both lookups, TryGetService and GetService.
 */
using System;
using Bentley.RalmeNo;
using Xunit;

namespace Bentley.RalmeNo.Tests
{
    public interface IStationService
    {
        string Name { get; }
    }

    public interface IUnregisteredService
    {
    }

    public class StationService : IStationService
    {
        public string Name { get { return "stations"; } }
    }

    public class CountingLoader : IServiceLoader<IStationService>
    {
        /// <summary>
        /// Counts LoadService calls, so the test can check that the manager calls its loader only
        /// once and caches the result.
        /// </summary>
        public int Loads;

        public IStationService LoadService()
        {
            Loads++;
            return new StationService();
        }
    }

    public class ServiceTests
    {
        [Fact]
        public void ARegisteredServiceIsLoadedOnceOnFirstUse()
        {
            CountingLoader loader = new CountingLoader();
            ServiceManager.Instance.RegisterService<IStationService>(loader);
            // A second registration of the same service type is ignored.
            ServiceManager.Instance.RegisterService<IStationService>(new CountingLoader());

            IStationService first = ServiceManager.Instance.GetService<IStationService>();
            IStationService second;
            Assert.True(ServiceManager.Instance.TryGetService(out second));

            Assert.Equal("stations", first.Name);
            Assert.Same(first, second);
            // Two lookups but one load: the second lookup gets the cached instance, which is also
            // why first and second are the same object.
            Assert.Equal(1, loader.Loads);
        }

        [Fact]
        public void AnUnregisteredServiceIsRefused()
        {
            IUnregisteredService service;
            Assert.False(ServiceManager.Instance.TryGetService(out service));
            Exception error = Assert.Throws<Exception>(() => ServiceManager.Instance.GetService<IUnregisteredService>());
            Assert.Contains("IUnregisteredService", error.Message);
        }
    }
}
