// Stand-in for the host's EC object contract Bentley.ECObjects.IECDescribed: the parts implement it but call none of its members
// through it, so it holds none.
namespace Bentley.ECObjects
{
    public interface IECDescribed
    {
    }
}
