// Stand-in for the host's EC relationship instance (Bentley.ECObjects.Instance.IECRelationshipInstance): an instance of a
// relationship class relating a source instance to a target instance.
namespace Bentley.ECObjects.Instance
{
    public interface IECRelationshipInstance : IECInstance
    {
        IECInstance Source { get; set; }
        IECInstance Target { get; set; }
    }
}
