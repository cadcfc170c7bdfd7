// Stand-in for the host's read side of a named-value store (Bentley.Collections.IReadAndRemoveNamedValues<T>): values by
// name, read, tested, typed and removed.
using System.Collections.Generic;

namespace Bentley.Collections
{
    public interface IReadAndRemoveNamedValues<T> : IEnumerable<KeyValuePair<string, T>>
    {
        ICollection<string> Keys { get; }
        bool ContainsKey(string name);
        bool TryGetValue(string name, out T value);
        bool TryGetValueAs<TValue>(string name, out TValue value);
        TValue GetValueAs<TValue>(string name);
        /// <summary>The value as that type; the default when there is none of that type.</summary>
        TValue GetValueAs<TValue>(string name, TValue defaultValue);
        bool Remove(string name);
    }
}
