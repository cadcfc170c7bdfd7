namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Generic typed accessor to read/write value associated with implmenter of IRoute or ILinear  
    /// Use this to pass a GetStationingElement delegate to the factory method that creates objects and associates them to Core Objects.
    /// </summary>
    public class StationingElementAccessor : Bentley.Collections.NamedValueAccessor<StationingElementAccessor, GetStationingElement>
    {
 
    }

}
