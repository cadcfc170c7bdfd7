// Stand-in for the host's relationship-collection event data (Bentley.ECObjects.Instance.IECRelationshipInstanceEventArgs
// and its handler), for 019's presentation relationships: the relationship instance added or removed.
namespace Bentley.ECObjects.Instance
{
    public delegate void ECRelationshipInstanceEventHandler(object sender, IECRelationshipInstanceEventArgs e);

    public interface IECRelationshipInstanceEventArgs
    {
        IECRelationshipInstance Instance { get; }
    }
}
