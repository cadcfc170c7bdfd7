/*
 * Copies one EC property value into another, recursing through arrays and structs and converting
 * between option handles and plain ints. Order matters: read-only, null, primitive, array, option
 * and struct cases are tested in turn and the first match returns.
 */
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    /// Extension class for efficient property value copying
    /// </summary>
    public static class PropertyExtension
    {
        private static void CopyNativeValue(this IECPropertyValue v, IECPropertyValue t)
        {
            object nativeValue;
            // If TryGetNativeValue fails, the target keeps whatever value it had rather than being
            // cleared.
            if (v.TryGetNativeValue(out nativeValue))
            {
                t.NativeValue = nativeValue;
            }
        }

        internal static void CopyValue(this IECPropertyValue v, IECPropertyValue t)
        {
            // A read-only target is skipped without error, and this also holds for nested structs
            // and arrays reached by recursion.
            if (t.IsReadOnly)
            {
                return;
            }

            if (v.IsNull)
            {
                t.SetToNull();
                return;
            }

            if (v.IsPrimitive && t.IsPrimitive)
            {
                CopyNativeValue(v, t);

                return;
            }

            if (v.IsArray)
            {
                var arrayV = (IECArrayValue) v;
                var arrayT = (IECArrayValue) t;

                bool isExtendingEmptyArray = false;
                // Differing counts clear the target and rebuild it by Add in source order; equal
                // counts overwrite in place by ArrayIndex. For example, a 3-element source onto a
                // 2-element target clears it and adds 3, while onto a 3-element target it reuses
                // the existing 3.
                if (arrayT.Count != arrayV.Count)
                {
                    arrayT.Clear();
                    isExtendingEmptyArray = true;
                }

                foreach (var child in arrayV.ContainedValues)
                {
                    IECPropertyValue targetChild;

                    if (isExtendingEmptyArray)
                    {
                        targetChild = arrayT.Add();
                    }
                    else
                    {
                        targetChild = arrayT[child.ArrayIndex];
                    }

                    child.CopyValue(targetChild);
                }

                return;
            }

            // The source check runs first, so an option source always writes its int value, even
            // when the target is an option too; only an int source meeting an option target is
            // wrapped in a new OptionEntryHandle.
            if (v.Type is LightweightOptionType)
            {
                t.NativeValue = ((OptionEntryHandle) v.NativeValue).IntValue;

                return;
            }

            if (t.Type is LightweightOptionType)
            {
                t.NativeValue = new OptionEntryHandle((int) v.NativeValue, false);

                return;
            }

            if (v is IECStructValue sv)
            {
                var tv = (t as IECStructValue);

                foreach (var child in sv)
                {
                    // Children are matched by property name. Nested structs and arrays recurse,
                    // while the null and native cases write directly and so skip the read-only
                    // check in CopyValue.
                    IECPropertyValue targetChild = tv[child.Property.Name];

                    var childstruct = targetChild as IECStructValue;
                    if (childstruct != null)
                    {
                        CopyValue(child, childstruct);
                        continue;
                    }
                    
                    if (targetChild.IsArray && child.IsArray)
                    {
                        CopyValue(child, targetChild);
                        continue;
                    }

                    if (child.IsNull)
                    {
                        targetChild.SetToNull();
                        continue;
                    }

                    CopyNativeValue(child, targetChild);
                }
                return;
            }

            // Any remaining pairing, such as a primitive source onto a non-primitive target, falls
            // through to a plain native copy.
            CopyNativeValue(v, t);
        }
    }
}
