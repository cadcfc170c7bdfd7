// Stand-in for the host's named EC object contract (Bentley.ECObjects.IECNamed).
namespace Bentley.ECObjects
{
    public interface IECNamed
    {
        string Name { get; }

        string DisplayLabel { get; }
    }
}
