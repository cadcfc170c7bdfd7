// Stand-in for members the host's EC objects have and the stand-in's interfaces leave out (Bentley.ECObjects.Instance):
// an instance's id, read-only flag and extended data, its values enumerated and found by access string; a class's
// extended data and property lookup by name (through base classes); a value's kind, null setting and copy. Given as
// extension members so the stand-in's value and instance classes need none of their own.
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Bentley.Collections;
using Bentley.ECObjects.Schema;

namespace Bentley.ECObjects.Instance
{
    public static class ECObjectMembers
    {
        private sealed class InstanceState
        {
            public string InstanceId = "";
            public bool IsReadOnly;
        }

        private static readonly ConditionalWeakTable<IECInstance, InstanceState> states = new ConditionalWeakTable<IECInstance, InstanceState>();

        extension(IECInstance instance)
        {
            /// <summary>The instance's id in its repository; empty until one is given.</summary>
            public string InstanceId
            {
                get { return states.GetValue(instance, i => new InstanceState()).InstanceId; }
                set { states.GetValue(instance, i => new InstanceState()).InstanceId = value ?? ""; }
            }

            public bool IsReadOnly
            {
                get { InstanceState state; return states.TryGetValue(instance, out state) && state.IsReadOnly; }
                set { states.GetValue(instance, i => new InstanceState()).IsReadOnly = value; }
            }

            public IReadAndRemoveNamedValues<object> ExtendedData
            {
                get { return ExtendedDataStore.ReadSideOf(instance); }
            }

            public IAddAndSetNamedValues<object> ExtendedDataValueSetter
            {
                get { return ExtendedDataStore.WriteSideOf(instance); }
            }

            /// <summary>The value at the access string ("Struct.Member" reaches a struct's member); null when there is none.</summary>
            public IECPropertyValue FindPropertyValue(string accessString, bool includeNull, bool includeArrays, bool createIfMissing)
            {
                string[] parts = accessString.Split('.');
                IECPropertyValue value = instance.GetPropertyValue(parts[0]);
                for (int i = 1; i < parts.Length && value != null; i++)
                {
                    IECStructValue structValue = value as IECStructValue;
                    value = structValue == null ? null : structValue[parts[i]];
                }
                return value;
            }
        }

        /// <summary>The values a container holds: an instance's or a struct value's by its class's properties, an array's members.</summary>
        public static IEnumerator<IECPropertyValue> GetEnumerator(this IECValueContainer container)
        {
            IEnumerable<IECPropertyValue> members = container as IEnumerable<IECPropertyValue>;
            if (members != null)
                return members.GetEnumerator();
            IECInstance instance = container as IECInstance;
            if (instance != null)
                return instance.ClassDefinition.Select(p => instance.GetPropertyValue(p.Name)).Where(v => v != null).ToList().GetEnumerator();
            IECStructValue structValue = container as IECStructValue;
            IECClass structClass = structValue == null ? null : structValue.Type as IECClass;
            if (structClass != null)
                return structClass.Select(p => structValue[p.Name]).Where(v => v != null).ToList().GetEnumerator();
            return Enumerable.Empty<IECPropertyValue>().GetEnumerator();
        }

        /// <summary>The member of the struct value of that name; null when it has none.</summary>
        public static IECPropertyValue GetPropertyValue(this IECStructValue structValue, string propertyName)
        {
            return structValue[propertyName];
        }

        /// <summary>Removes every member of an array value.</summary>
        public static void Clear(this IECArrayValue array)
        {
            ECArrayValue own = array as ECArrayValue;
            if (own == null)
                throw new ECObjectsException.UnsupportedOperation("Clear of " + array.AccessString);
            own.Clear();
        }

        public static void RemoveAt(this IECArrayValue array, int index)
        {
            ECArrayValue own = array as ECArrayValue;
            if (own == null)
                throw new ECObjectsException.UnsupportedOperation("RemoveAt of " + array.AccessString);
            own.RemoveAt(index);
        }

        extension(IECClass ecClass)
        {
            public IReadAndRemoveNamedValues<object> ExtendedData
            {
                get { return ExtendedDataStore.ReadSideOf(ecClass); }
            }

            public IAddAndSetNamedValues<object> ExtendedDataValueSetter
            {
                get { return ExtendedDataStore.WriteSideOf(ecClass); }
            }

            /// <summary>The property of that name, the class's own or a base class's; null when there is none.</summary>
            public IECProperty FindProperty(string propertyName)
            {
                return ecClass.Properties(true).FirstOrDefault(p => p.Name == propertyName);
            }

            /// <summary>True when the class (or a base class) has a property of that name.</summary>
            public bool Contains(string propertyName)
            {
                return ecClass.FindProperty(propertyName) != null;
            }
        }

        extension(IECPropertyValue value)
        {
            public bool IsPrimitive
            {
                get { return !(value is IECArrayValue) && !(value is IECStructValue); }
            }

            public bool IsStruct
            {
                get { return value is IECStructValue; }
            }

            public bool IsReadOnly
            {
                get
                {
                    Lightweight.LightweightProperty property = value.Property as Lightweight.LightweightProperty;
                    return property != null && property.IsReadOnly;
                }
            }

            public bool TryGetIntValue(out int intValue)
            {
                intValue = 0;
                if (value.IsNull || !value.IsPrimitive)
                    return false;
                intValue = value.IntValue;
                return true;
            }

            public bool TryGetNativeValue(out object nativeValue)
            {
                nativeValue = value.IsNull ? null : value.NativeValue;
                return nativeValue != null;
            }

            public void SetToNull()
            {
                value.NativeValue = null;
            }

            /// <summary>A detached copy of a primitive value (its property, type and current value).</summary>
            public IECPropertyValue Clone()
            {
                return new DetachedValue(value);
            }

            /// <summary>A detached copy, as a value of the given container (the copy keeps no link to it).</summary>
            public IECPropertyValue Clone(IECValueContainer container)
            {
                return new DetachedValue(value);
            }
        }
    }
}
