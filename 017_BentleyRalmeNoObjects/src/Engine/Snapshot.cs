/*
 * Records the property values of an ECInstance into a flat list of containers, later tells whether
 * the instance has changed, and can write the recorded values back. CreateSnapShot appends one
 * container for each value container it visits, depth first: the instance's own container at index
 * 0, then the container of each struct or array's elements right after the container that holds
 * its entry. ResetFromSnapShot and ResetArrayFromSnapShot walk the instance in the same order and
 * share a ref index into the list, so the two walks must stay in step. Only non-null values are
 * recorded, arrays record their element count, and deep-copyable values are copied. Compare and
 * UpdateSnapShot walk only the recorded pairs.
 */
using System;
using System.Collections.Generic;
using Bentley.Collections;
using Bentley.ECObjects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.PrimitiveValues;
using Bentley.ECObjects.Schema;
using Bentley.Exceptions;

namespace Bentley.RalmeNo.Objects.Engine
{
    /// <summary>
    /// Structure used to ignore properties during snapshotting (because of circular references)
    /// </summary>
    internal class IgnorePropertyForSnapShot
    {
        /// <summary>
        /// Caches, for each property, whether it is marked to be ignored. Each property is looked
        /// up through NamedValueAccessor once, and the stored answer is reused after that.
        /// </summary>
        private static Dictionary<IECProperty, bool> s_ignoreProperties = new Dictionary<IECProperty, bool>();

        public static bool IsIgnored(IECProperty property)
        {
            bool value = false;

            if (s_ignoreProperties.TryGetValue(property, out value))
            {
                return value;
            }
            else
            {
                value = NamedValueAccessor<IgnoreInSnapshotAccessor, bool>.IsContainedIn(property);
                s_ignoreProperties.Add(property, value);
                return value;
            }
        }
    }

    /// <summary>
    /// Holds the recorded pairs of one value container: the instance itself, one struct, or the
    /// elements of one array.
    /// </summary>
    internal class ValueAccessorValuePairContainer
    {
        private List<ValueAccessorValuePair> m_list = new List<ValueAccessorValuePair>();

        /// <summary>
        /// Default constructor
        /// </summary>
        public ValueAccessorValuePairContainer() { }

        /// <summary>
        /// Copy constructor
        /// </summary>
        /// <param name="containerIn"></param>
        public ValueAccessorValuePairContainer(ValueAccessorValuePairContainer containerIn)
        {
            // Accessors are shared with the source, while deep-copyable values are copied, so the
            // two containers do not share those values.
            m_list = new List<ValueAccessorValuePair>();

            foreach (ValueAccessorValuePair valueAccessorValuePair in containerIn.m_list)
            {
                IDeepCopyable deepCopyObject = valueAccessorValuePair.NativeValue as IDeepCopyable;
                if (deepCopyObject != null)
                {
                    m_list.Add(new ValueAccessorValuePair(valueAccessorValuePair.ValueAccessor, deepCopyObject.GetDeepCopy()));
                }
                else
                {
                    m_list.Add(new ValueAccessorValuePair(valueAccessorValuePair.ValueAccessor, valueAccessorValuePair.NativeValue));
                }
            }
        }

        /// <summary>
        /// Find entry in the containe, using accesstring as it. Return entry if found or null otherwise.
        /// </summary>
        public ValueAccessorValuePair Find(string accesString)
        {
            // Linear search by exact, case-sensitive AccessString. The first match wins, and null
            // means the value was not recorded because CreateSnapShot skipped it as null.
            foreach (ValueAccessorValuePair valueAccessorValuePair in m_list)
            {
                if (valueAccessorValuePair.ValueAccessor.AccessString == accesString)
                {
                    return valueAccessorValuePair;
                }
            }
            return null;
        }

        public List<ValueAccessorValuePair> Values
        {
            get { return m_list; }
            set { m_list = value; }
        }
    }

    /// <summary>
    /// NativeValue holds the primitive's value, the element count for an array accessor, or the
    /// struct's own NativeValue for a struct accessor.
    /// </summary>
    internal class ValueAccessorValuePair
    {
        private IECPropertyValue m_valueAccessor;   // Contains information about the ECProperty and indexes if it is from an array.
        private object m_nativeValue;               // NativeValue of ValueAccessor at time of snapshot.

        /// <summary>
        /// Constructor
        /// </summary>
        public ValueAccessorValuePair(IECPropertyValue valueAccessor, object nativeValue)
        {
            m_valueAccessor = valueAccessor;
            m_nativeValue = nativeValue;
        }
        /// <summary>
        /// ValueAccessor accessor
        /// </summary>
        public IECPropertyValue ValueAccessor => m_valueAccessor;
        /// <summary>
        /// NativeValue accessor and mutator
        /// </summary>
        public object NativeValue
        {
            get { return m_nativeValue; }
            set { m_nativeValue = value; }
        }
    }

    internal class LightECInstanceSerializer
    {

        #region SnapShot

        internal static List<ValueAccessorValuePairContainer> CreateSnapShot(IECInstance ecInstance)
        {
            // Index 0 of the returned list is the instance's own container; nested containers
            // follow in the order they were visited.
            List<ValueAccessorValuePairContainer> properties = new List<ValueAccessorValuePairContainer>();
            CreateSnapShot(ecInstance, properties);
            return properties;
        }

        /// <summary>
        /// Update a snapshot with current NativeValue in the associated ECInstance
        /// </summary>
        /// 
        internal static void UpdateSnapShot(List<ValueAccessorValuePairContainer> properties)
        {
            if (properties == null)
            {
                throw new ArgumentNullException("properties");
            }

            // Only primitive pairs are refreshed. Array counts and struct entries keep their
            // recorded values, so a changed array length still shows up in Compare.
            foreach (ValueAccessorValuePairContainer valueAccessorValuePairContainer in properties)
            {
                foreach (ValueAccessorValuePair valueAccessorValuePair in valueAccessorValuePairContainer.Values)
                {
                    IECPropertyValue valueAccessor = valueAccessorValuePair.ValueAccessor;
                    if (valueAccessor.IsPrimitive)
                    {
                        // A value that is now null is stored as null, and Compare then skips this
                        // pair.
                        if (valueAccessor.IsNull)
                        {
                            valueAccessorValuePair.NativeValue = null;
                        }
                        else
                        {
                            IDeepCopyable deepCopyObject = valueAccessorValuePair.ValueAccessor.NativeValue as IDeepCopyable;
                            if (deepCopyObject != null)
                            {
                                valueAccessorValuePair.NativeValue = deepCopyObject.GetDeepCopy();
                            }
                            else
                            {
                                valueAccessorValuePair.NativeValue = valueAccessorValuePair.ValueAccessor.NativeValue;
                            }
                        }
                    }
                }
            }
        }

        internal static void ResetFromSnapShot(IECInstance ecInstance, List<ValueAccessorValuePairContainer> properties)
        {
            if (properties == null)
            {
                throw new ArgumentNullException("properties");
            }

            // Starts at 0, the instance's own container, which is where CreateSnapShot began.
            int indexInProperties = 0;
            ResetFromSnapShot(ecInstance, properties, ref indexInProperties);
        }

        private static void ResetArrayFromSnapShot(IECArrayValue arrayValue, List<ValueAccessorValuePairContainer> properties, ref int indexInProperties)
        {

            ValueAccessorValuePairContainer containerInProperties = properties[indexInProperties];
            if (containerInProperties == null)
            {
                ThrowingPolicy.Apply(new Exception("Container is not found."));
            }

            // The array's count entry is looked up in the current container first, then in earlier
            // containers going backwards, for example from index 3 to 2, 1 and 0.
            ValueAccessorValuePair pairInProperties = containerInProperties.Find(arrayValue.AccessString);
            for (int i = indexInProperties - 1; i >= 0 && pairInProperties == null; i--)
            {
                pairInProperties = properties[i].Find(arrayValue.AccessString);
            }
            // No recorded count means the array was null when it was recorded, so it is set to
            // null again.
            if (pairInProperties == null)
            {
                arrayValue.SetToNull();
                return;
            }
            // Same length: step to the container of its elements and restore them in place.
            if (arrayValue.Count == (Int32)pairInProperties.NativeValue)
            {
                indexInProperties++;
                ResetFromSnapShot(arrayValue.ContainedValues, properties, ref indexInProperties);
            }
            else if (arrayValue.Count > (Int32)pairInProperties.NativeValue)
            {
                // Extra elements are removed from the end. For example, 5 elements against a
                // stored 3 removes index 4 and then index 3, and the rest are restored as for
                // equal lengths.
                for (int i = arrayValue.Count - 1; i >= (Int32)pairInProperties.NativeValue; i--)
                {
                    arrayValue.RemoveAt(i);
                }
                indexInProperties++;
                ResetFromSnapShot(arrayValue.ContainedValues, properties, ref indexInProperties);
            }
            else if (arrayValue.Count < (Int32)pairInProperties.NativeValue)
            {
                // Fewer elements than recorded: the recorded accessors in the element container
                // are written back directly instead of walking the current array, recursing
                // through structs and arrays as the main walk does.
                indexInProperties++;
                ValueAccessorValuePairContainer localSnapshot = properties[indexInProperties];
                if (localSnapshot == null)
                {
                    ThrowingPolicy.Apply(new Exception("Container is not found."));
                }

                foreach (ValueAccessorValuePair valueAccessorValuePair in localSnapshot.Values)
                {
                    IECPropertyValue valueAccessor = valueAccessorValuePair.ValueAccessor;
                    if (valueAccessor.IsPrimitive)
                    {
                        if (valueAccessor.Type is IECPrimitiveType)
                        {
                            IDeepCopyable deepCopyObject = valueAccessorValuePair.NativeValue as IDeepCopyable;
                            if (deepCopyObject != null)
                            {
                                valueAccessor.NativeValue = deepCopyObject.GetDeepCopy();
                            }
                            else
                            {
                                valueAccessor.NativeValue = valueAccessorValuePair.NativeValue;
                            }
                        }
                    }
                    else if (valueAccessor.IsStruct)
                    {
                        indexInProperties++;
                        ResetFromSnapShot(valueAccessor.ContainedValues, properties, ref indexInProperties);
                    }
                    else if (valueAccessorValuePair.ValueAccessor is IECArrayValue)
                    {
                        arrayValue = valueAccessorValuePair.ValueAccessor as IECArrayValue;
                        IECArrayType type = (IECArrayType)arrayValue.Type;
                        if (type.ElementType is IECPrimitiveType)
                        {
                            ResetArrayFromSnapShot(arrayValue, properties, ref indexInProperties);
                        }
                        else if (type.ElementType is IECClass)
                        {
                            ResetArrayFromSnapShot(arrayValue, properties, ref indexInProperties);
                        }
                    }
                }
            }
        }

        private static void ResetFromSnapShot(IECValueContainer valueContainer, List<ValueAccessorValuePairContainer> properties, ref int indexInProperties)
        {
            // containerInProperties stays the container found on entry for the whole loop, while
            // recursion into structs and arrays moves the shared index forward.
            ValueAccessorValuePairContainer containerInProperties = properties[indexInProperties];

            foreach (IECPropertyValue ecPropertyValue in valueContainer)
            {
                // A property is skipped only when it is null now and was not recorded. A property
                // recorded as non-null but null now is restored.
                if (!ecPropertyValue.IsNull || containerInProperties.Find(ecPropertyValue.AccessString) != null)
                {
                    if (ecPropertyValue.IsPrimitive)
                    {
                        if (ecPropertyValue.Type is IECPrimitiveType)
                        {
                            ValueAccessorValuePair entryInSnapshot = containerInProperties.Find(ecPropertyValue.AccessString);
                            if (entryInSnapshot != null)
                            {
                                IDeepCopyable deepCopyObject = entryInSnapshot.NativeValue as IDeepCopyable;
                                if (deepCopyObject != null)
                                {
                                    ecPropertyValue.NativeValue = deepCopyObject.GetDeepCopy();
                                }
                                else
                                {
                                    ecPropertyValue.NativeValue = entryInSnapshot.NativeValue;
                                }
                            }
                            else
                            {
                                // Not finding the value in the container means it was null at
                                // snapshot time, so a value set since then is cleared.
                                ecPropertyValue.SetToNull();
                            }
                        }
                    }
                    else if (ecPropertyValue.IsStruct)
                    {
                        // Advances before recursing, because CreateSnapShot appended the struct's
                        // container right after the container it is listed in.
                        indexInProperties++;
                        ResetFromSnapShot(ecPropertyValue.ContainedValues, properties, ref indexInProperties);
                    }
                    else if (ecPropertyValue is IECArrayValue)
                    {
                        IECArrayValue arrayValue = (IECArrayValue)ecPropertyValue;
                        IECArrayType type = (IECArrayType)ecPropertyValue.Type;
                        if (type.ElementType is IECPrimitiveType)
                        {
                            ResetArrayFromSnapShot(arrayValue, properties, ref indexInProperties);
                        }
                        else if (type.ElementType is IECClass)
                        {
                            ResetArrayFromSnapShot(arrayValue, properties, ref indexInProperties);
                        }
                    }
                }
            }
        }

        private static unsafe bool UnSafeCompare(byte[] bytesA, byte[] bytesB)
        {
            // Arrays of different lengths are never equal; arrays of equal length are compared in
            // blocks and then byte by byte.
            int lenA = bytesA.Length;
            if (lenA != bytesB.Length)
            {
                return false;
            }

            fixed (Byte* pinnedA = bytesA)
            {
                fixed (Byte* pinnedB = bytesB)
                {
                    Byte* pbA = pinnedA;
                    Byte* pbB = pinnedB;

                    // Each pass reads five 4-byte values at offsets 0, 2, 4, 6 and 8, which covers
                    // 12 bytes, then moves on by 10. Requiring 12 remaining bytes keeps every read
                    // inside both arrays.
                    while (lenA >= 12)
                    {
                        if (*((int*)pbA) != *((int*)pbB) || *((int*)(pbA + 2)) != *((int*)(pbB + 2))
                            || *((int*)(pbA + 4)) != *((int*)(pbB + 4)) || *((int*)(pbA + 6)) != *((int*)(pbB + 6))
                            || *((int*)(pbA + 8)) != *((int*)(pbB + 8)))
                            break;

                        pbA += 10;
                        pbB += 10;
                        lenA -= 10;
                    }

                    // Also rescans from the start of a block where a mismatch broke the loop
                    // above, and stops at the differing byte with lenA still above zero.
                    while (lenA > 0)
                    {
                        if (*pbA != *pbB)
                            break;

                        pbA += 1;
                        pbB += 1;
                        lenA -= 1;
                    }

                    // True only when every byte matched. For example, two 5-byte arrays skip the
                    // block loop, and all 5 bytes are checked one at a time.
                    return (lenA <= 0);
                }
            }
        }

        private static bool AreEqual(Object firstValue, Object secondValue)
        {
            // Byte arrays are compared by content; anything else uses the first value's Equals,
            // and the caller has already checked that this value is not null.
            byte[] firstObject = firstValue as byte[];
            byte[] secondObject = secondValue as byte[];
            if (firstObject != null && secondObject != null)
            {
                return UnSafeCompare(firstObject, secondObject);
            }
            else
            {
                return firstValue.Equals(secondValue);
            }
        }

        /// <summary>
        /// Returns true when a recorded value differs from the instance. haveToRecreateSnapShot
        /// becomes true when an array count has changed. toIgnoreAsDependencyChange stays true
        /// unless the change is in a property that is not marked ignored, and such a change returns
        /// at once. Changes only in ignored properties are still reported as true once the loop
        /// ends, with toIgnoreAsDependencyChange left true.
        /// </summary>
        internal static bool Compare(List<ValueAccessorValuePairContainer> properties, out bool haveToRecreateSnapShot, out bool toIgnoreAsDependencyChange)
        {
            haveToRecreateSnapShot = false;

            toIgnoreAsDependencyChange = true;

            bool otherCompareSucceeded = false;

            if (properties == null)
            {
                throw new ArgumentNullException("properties");
            }

            foreach (ValueAccessorValuePairContainer valueAccessorValuePairContainer in properties)
            {
                foreach (ValueAccessorValuePair pair in valueAccessorValuePairContainer.Values)
                {
                    IECPropertyValue ecPropertyValue = pair.ValueAccessor;

                    IECArrayValue arrayValue = ecPropertyValue as IECArrayValue;
                    // For example, an array recorded with 2 elements that now holds 3 sets
                    // haveToRecreateSnapShot; if its property is not ignored, the method returns
                    // true straight away.
                    if (arrayValue != null && arrayValue.Count != (Int32)pair.NativeValue)
                    {
                        haveToRecreateSnapShot = true;

                        if (!IgnorePropertyForSnapShot.IsIgnored(ecPropertyValue.Property))
                        {
                            toIgnoreAsDependencyChange = false;
                            return true;
                        }
                        else
                        {
                            otherCompareSucceeded = true;
                        }
                    }

                    if (ecPropertyValue.IsPrimitive && ecPropertyValue.Type is IECPrimitiveType)
                    {
                        // Pairs recorded as null are not compared; UpdateSnapShot stores null for
                        // values that were null at the time.
                        if (pair.NativeValue != null)
                        {
                            try
                            {
                                // A value that has become null counts as a change, as does any
                                // value AreEqual finds different, for example a recorded 3 against
                                // a current 4.
                                if (ecPropertyValue.IsNull || !AreEqual(pair.NativeValue, ecPropertyValue.NativeValue))
                                {
                                    if (!IgnorePropertyForSnapShot.IsIgnored(ecPropertyValue.Property))
                                    {
                                        toIgnoreAsDependencyChange = false;
                                        return true;
                                    }
                                    else
                                    {
                                        otherCompareSucceeded = true;
                                    }
                                }
                            }
                            catch (Exception)
                            {
                                // An exception during the comparison is reported as a change, and
                                // toIgnoreAsDependencyChange keeps whatever value it had at that
                                // point.
                                return true;
                            }
                        }
                    }
                }
            }

            return otherCompareSucceeded;
        }

        private static void CreateSnapShot(IECValueContainer valueContainer, List<ValueAccessorValuePairContainer> properties)
        {
            if (valueContainer == null)
            {
                throw new ArgumentException("CantBeNullExceptionMessage");
            }
            // The container is appended before its children are visited, so a parent container
            // always comes before the containers of its structs and arrays.
            ValueAccessorValuePairContainer localProperties = new ValueAccessorValuePairContainer();
            properties.Add(localProperties);
            foreach (IECPropertyValue ecPropertyValue in valueContainer)
            {
                // Null values are not recorded. This is how the reset code tells a value that was
                // null from a recorded one.
                if (!ecPropertyValue.IsNull)
                {
                    if (ecPropertyValue.IsPrimitive)
                    {
                        if (ecPropertyValue.Type is IECPrimitiveType)
                        {
                            IDeepCopyable deepCopyObject = ecPropertyValue.NativeValue as IDeepCopyable;
                            // Primitive pairs keep a clone of the accessor, while the struct and
                            // array pairs below keep the accessor itself.
                            IECPropertyValue ecPropertyValueClone = ecPropertyValue.Clone(ecPropertyValue.Container);
                            if (deepCopyObject != null)
                            {
                                localProperties.Values.Add(new ValueAccessorValuePair(ecPropertyValueClone, deepCopyObject.GetDeepCopy()));
                            }
                            else
                            {
                                localProperties.Values.Add(new ValueAccessorValuePair(ecPropertyValueClone, ecPropertyValue.NativeValue));
                            }
                        }
                    }
                    else if (ecPropertyValue.IsStruct)
                    {
                        // Records the struct's accessor, then appends a container for its members.
                        localProperties.Values.Add(new ValueAccessorValuePair(ecPropertyValue, ecPropertyValue.NativeValue));
                        CreateSnapShot(ecPropertyValue.ContainedValues, properties);
                    }
                    else if (ecPropertyValue is IECArrayValue)
                    {
                        IECArrayValue arrayValue = (IECArrayValue)ecPropertyValue;
                        IECArrayType type = (IECArrayType)ecPropertyValue.Type;
                        if (type.ElementType is IECPrimitiveType)
                        {
                            // Arrays record their element count, not their contents, which go into
                            // the next container. ResetArrayFromSnapShot and Compare cast this
                            // count back to Int32.
                            localProperties.Values.Add(new ValueAccessorValuePair(ecPropertyValue, arrayValue.Count));
                            CreateSnapShot(ecPropertyValue.ContainedValues, properties);
                        }
                        else if (type.ElementType is IECClass)
                        {
                            // Arrays of class elements are recorded the same way as primitive
                            // arrays: the count here, the elements in the next container.
                            localProperties.Values.Add(new ValueAccessorValuePair(ecPropertyValue, arrayValue.Count));
                            CreateSnapShot(ecPropertyValue.ContainedValues, properties);
                        }
                    }
                }
            }
        }
        #endregion snapShot


    }
}
