// Stand-in for the host's read side of a named-value store (Bentley.Collections.IReadAndRemoveNamedValues<T>): values by
// name, read, tested, typed and removed.
using System.Collections.Generic;

namespace Bentley.Collections
{
    public interface IReadAndRemoveNamedValues<T>
    {
        ICollection<string> Keys { get; }
        bool ContainsKey(string name);
        bool TryGetValue(string name, out T value);
        bool TryGetValueAs<TValue>(string name, out TValue value);
        TValue GetValueAs<TValue>(string name);
        bool Remove(string name);
    }
}
