// Stand-in for the host's named-value dictionary (Bentley.Collections.OptimizedDictionary<T>): a dictionary by name that
// an owner keeps null until the first value is added; the static helpers hand out its read side (empty for a null one)
// and its write side (made on first use).
using System.Collections.Generic;

namespace Bentley.Collections
{
    public class OptimizedDictionary<T> : Dictionary<string, T>, IReadAndRemoveNamedValues<T>, IAddAndSetNamedValues<T>
    {
        private static readonly OptimizedDictionary<T> Empty = new OptimizedDictionary<T>();

        public static IReadAndRemoveNamedValues<T> GetToReadAndRemoveNamedValues(OptimizedDictionary<T> dictionary)
        {
            return dictionary ?? Empty;
        }

        public static IAddAndSetNamedValues<T> GetToAddAndSetNamedValues(ref OptimizedDictionary<T> dictionary)
        {
            if (dictionary == null)
                dictionary = new OptimizedDictionary<T>();
            return dictionary;
        }

        ICollection<string> IReadAndRemoveNamedValues<T>.Keys
        {
            get { return Keys; }
        }

        void IAddAndSetNamedValues<T>.Add(string name, T value)
        {
            this[name] = value;
        }

        public bool TryGetValueAs<TValue>(string name, out TValue value)
        {
            T stored;
            if (TryGetValue(name, out stored) && stored is TValue)
            {
                value = (TValue)(object)stored;
                return true;
            }
            value = default(TValue);
            return false;
        }

        public TValue GetValueAs<TValue>(string name, TValue defaultValue)
        {
            TValue value;
            return TryGetValueAs(name, out value) ? value : defaultValue;
        }

        void IAddAndSetNamedValues<T>.Add(KeyValuePair<string, T> pair)
        {
            this[pair.Key] = pair.Value;
        }

        public TValue GetValueAs<TValue>(string name)
        {
            return (TValue)(object)this[name];
        }
    }
}
