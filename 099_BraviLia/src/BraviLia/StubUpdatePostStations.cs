using System.Linq;

namespace BraviLia
{
    /// <summary>
    /// Test double that reports every post as having a station, so tests run without reading item
    /// types.
    /// </summary>
    public class StubUpdatePostStations : IPostHasStation
    {
        public StubUpdatePostStations() { }

        public bool PostHasStationItemTypeValue(object post)
        {
            // Return true to stub the actual test from the unit test environment
            return true;
        }
    }
}
