/*
 * Contract for testing whether a given post carries a station value.
 */
namespace BraviLia
{
    public interface IPostHasStation
    {
        bool PostHasStationItemTypeValue(object post);
    }
}
