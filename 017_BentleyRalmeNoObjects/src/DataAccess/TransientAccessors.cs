/*
 * Stores per-instance markers on IECInstance objects through named-value accessors: the class
 * recorded for an unknown class, and an equivalent-native flag. Both setters keep the first stored
 * value and ignore later calls.
 */
using Bentley.Collections;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using Bentley.ECSystem.Repository;
namespace Bentley.RalmeNo.Objects.DataAccess
{
    public class UnknownClassAccessor
    {
        [KeyName("BCO.UnknownClass")]
        private class InnerAccessor : NamedValueAccessor<UnknownClassAccessor.InnerAccessor, IECClass> { }
        public static IECClass GetFrom(IECInstance instance)
        {
            IECClass ecClass = null;
            InnerAccessor.TryGetFrom(instance, out ecClass);
            return ecClass;
        }
        public static void Set(IECInstance instance, IECClass ecClass)
        {
            if (!InnerAccessor.IsContainedIn(instance))
                InnerAccessor.SetIn(instance, ecClass);
        }
    }
    public class EquivalentNativeAccessor
    {
        [KeyName("BCO.EquivalentNative")]
        private class InnerAccessor : NamedValueAccessor<EquivalentNativeAccessor.InnerAccessor, bool> { }
        public static bool IsContainedIn(IECInstance instance)
        {
            // Only the key's presence matters here; the stored value is always true and is never
            // read.
            return InnerAccessor.IsContainedIn(instance);
        }
        public static void Set(IECInstance instance)
        {
            if (!InnerAccessor.IsContainedIn(instance))
                InnerAccessor.SetIn(instance, true);
        }
    }
}
