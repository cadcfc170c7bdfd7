// Stand-in for the extended data the host keeps on its EC objects (instances, classes, properties are extendable there):
// the stand-in's EC objects keep theirs here, one named-value dictionary per object for as long as it lives.
using System.Runtime.CompilerServices;

namespace Bentley.Collections
{
    public static class ExtendedDataStore
    {
        private static readonly ConditionalWeakTable<object, OptimizedDictionary<object>> store = new ConditionalWeakTable<object, OptimizedDictionary<object>>();

        /// <summary>The read side of the object's named values: its own when it is extendable.</summary>
        public static IReadAndRemoveNamedValues<object> ReadSideOf(object owner)
        {
            IExtendable extendable = owner as IExtendable;
            if (extendable != null)
                return extendable.ExtendedData;
            OptimizedDictionary<object> values;
            return OptimizedDictionary<object>.GetToReadAndRemoveNamedValues(store.TryGetValue(owner, out values) ? values : null);
        }

        /// <summary>The write side of the object's named values: its own when it is extendable.</summary>
        public static IAddAndSetNamedValues<object> WriteSideOf(object owner)
        {
            IExtendable extendable = owner as IExtendable;
            if (extendable != null)
                return extendable.ExtendedDataValueSetter;
            return store.GetValue(owner, o => new OptimizedDictionary<object>());
        }
    }
}
