// Stand-in for the host's struct serializer contract (Bentley.ECObjects.Instance.IECStructSerializer): an object that
// fills a struct value from itself.
namespace Bentley.ECObjects.Instance
{
    public interface IECStructSerializer
    {
        bool PopulateStruct(ref IECStructValue iecStruct);
        /// <summary>Reads the object's values back from the struct value.</summary>
        bool LoadFromStruct(IECStructValue iecStruct, object context);
    }
}
