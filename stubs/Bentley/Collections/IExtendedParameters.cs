// Stand-in for the host's extended parameters of a service call (Bentley.Collections.IExtendedParameters): named values
// a caller hands along (read through NamedValueAccessor).
namespace Bentley.Collections
{
    public interface IExtendedParameters : IExtendable
    {
        /// <summary>Adds the named value, replacing any value it had.</summary>
        void Add(string name, object value);
    }
}
