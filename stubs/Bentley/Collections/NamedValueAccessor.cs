// Stand-in for the host's typed accessor of a named value (Bentley.Collections.NamedValueAccessor<TAccessor, TValue>):
// the value of type TValue kept under the accessor class's key name (its [KeyName], else its full name) in a named-value
// store or an extendable object.
namespace Bentley.Collections
{
    public abstract class NamedValueAccessor<TAccessor, TValue>
    {
        /// <summary>The accessor's [KeyName], else its type's full name.</summary>
        public static string Name
        {
            get
            {
                object[] keys = typeof(TAccessor).GetCustomAttributes(typeof(KeyNameAttribute), false);
                return keys.Length > 0 ? ((KeyNameAttribute)keys[0]).Name : typeof(TAccessor).FullName;
            }
        }

        public static void SetIn(IAddAndSetNamedValues<object> values, TValue value)
        {
            values.Add(Name, value);
        }

        public static void SetIn(IExtendable extendable, TValue value)
        {
            SetIn(extendable.ExtendedDataValueSetter, value);
        }

        /// <summary>Sets the value on any object (an EC instance, class or property) through its extended data.</summary>
        public static void SetIn(object owner, TValue value)
        {
            SetIn(ExtendedDataStore.WriteSideOf(owner), value);
        }

        public static bool TryGetFrom(object owner, out TValue value)
        {
            return TryGetFrom(ExtendedDataStore.ReadSideOf(owner), out value);
        }

        public static TValue GetFrom(object owner)
        {
            return GetFrom(ExtendedDataStore.ReadSideOf(owner));
        }

        public static bool IsContainedIn(object owner)
        {
            return IsContainedIn(ExtendedDataStore.ReadSideOf(owner));
        }

        public static bool RemoveFrom(object owner)
        {
            return RemoveFrom(ExtendedDataStore.ReadSideOf(owner));
        }

        public static bool TryGetFrom(IReadAndRemoveNamedValues<object> values, out TValue value)
        {
            return values.TryGetValueAs(Name, out value);
        }

        public static bool TryGetFrom(IExtendable extendable, out TValue value)
        {
            return TryGetFrom(extendable.ExtendedData, out value);
        }

        public static TValue GetFrom(IReadAndRemoveNamedValues<object> values)
        {
            TValue value;
            TryGetFrom(values, out value);
            return value;
        }

        public static TValue GetFrom(IExtendable extendable)
        {
            return GetFrom(extendable.ExtendedData);
        }

        public static bool IsContainedIn(IReadAndRemoveNamedValues<object> values)
        {
            return values.ContainsKey(Name);
        }

        public static bool IsContainedIn(IExtendable extendable)
        {
            return IsContainedIn(extendable.ExtendedData);
        }

        public static bool RemoveFrom(IReadAndRemoveNamedValues<object> values)
        {
            return values.Remove(Name);
        }

        public static bool RemoveFrom(IExtendable extendable)
        {
            return RemoveFrom(extendable.ExtendedData);
        }
    }
}
