// Stand-in for the host's container of named values with a class (Bentley.ECObjects.Instance.IECNamedValueContainer),
// for 019's presentation instances (a lightweight instance is one).
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public interface IECNamedValueContainer
    {
        IECClass ClassDefinition { get; }
    }
}
