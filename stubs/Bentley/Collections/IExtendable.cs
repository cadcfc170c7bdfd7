// Stand-in for the host's extendable object (Bentley.Collections.IExtendable): an object that carries named values for
// its users beside its own data.
namespace Bentley.Collections
{
    public interface IExtendable
    {
        IReadAndRemoveNamedValues<object> ExtendedData { get; }
        IAddAndSetNamedValues<object> ExtendedDataValueSetter { get; }
    }
}
