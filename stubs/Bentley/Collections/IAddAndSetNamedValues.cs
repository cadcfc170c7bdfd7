// Stand-in for the host's write side of a named-value store (Bentley.Collections.IAddAndSetNamedValues<T>).
namespace Bentley.Collections
{
    public interface IAddAndSetNamedValues<T>
    {
        /// <summary>Adds the value under the name, replacing any value it had.</summary>
        void Add(string name, T value);
        void Add(System.Collections.Generic.KeyValuePair<string, T> pair);
        T this[string name] { set; }
    }
}
