// Stand-in for the host's array of struct values (Bentley.ECObjects.Instance.IECStructArrayValue): members added by class.
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public interface IECStructArrayValue : IECArrayValue
    {
        IECStructValue Add(IECClass memberType);
        IECStructValue Add(string memberType);
    }
}
