/*
 * Keeps an element's item-type instances and ECXAttribute instances in two lists. Each list is
 * filled the first time its property is read, from a persistence hook that subclasses override,
 * and is merged with instances added through the set methods. Entries are keyed by class name plus
 * schema name, and setting an instance first removes a stored one of the same class. A deep copy
 * builds a LightCustomPropertiesProxy of clones, copying each instance's property values
 * recursively through primitives, arrays and structs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Bentley.RalmeNo.CadSystem.Interfaces;
using Bentley.RalmeNo.ContentManagementModel;
using Bentley.RalmeNo.DomainModel;
using Bentley.RalmeNo.Objects;
using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;

namespace Bentley.RalmeNo.Model
{
    /// <summary>
    /// Represents the custom ECProperties for a Feature Definition
    /// For use with Item Type instances and ECXAttribute instances
    /// </summary>
    public abstract class CustomPropertiesProxy: IClonableForDeepCopy
    {
        /// <summary>
        /// Item-type instances, kept to one per class name and schema name pair, filled both by
        /// SetCustomProperties and by the first read of ItemTypeInstances.
        /// </summary>
        private List<IECInstance> m_itemTypes = new List<IECInstance>();
        private List<IECInstance> m_ECXAttributeInstances = new List<IECInstance>();
        /// <summary>
        /// Set once the matching persistence hook has been merged in, so each hook runs at most
        /// once per proxy.
        /// </summary>
        private bool m_gotItemTypesFromPersistence;
        private bool m_gotECXAttributesFromPersistence;

        /// <summary>
        /// Gets the ECInstances representing the item-type applied to this element
        /// </summary>
        public IEnumerable<IECInstance> ItemTypeInstances
        {
            get
            {
                // An instance added through SetCustomProperties before this first read takes
                // priority, because a persisted instance of the same class fails the containment
                // check and is skipped.
                if (!m_gotItemTypesFromPersistence)
                {
                    foreach (IECInstance instance in GetItemTypesFromPersistence())
                    {
                        if (!ContainsItemTypeOfType(instance.ClassDefinition))
                        {
                            m_itemTypes.Add(instance);
                        }
                    }
                    m_gotItemTypesFromPersistence = true;
                }
                // The read-only wrapper stays backed by the live list, so a caller holding the
                // result sees later additions and removals.
                return m_itemTypes.AsReadOnly();
            }
        }

        /// <summary>
        /// Gets the ECInstances representing the ECInstances applied to this element
        /// </summary>
        public IEnumerable<IECInstance> ECXAttributeInstances
        {
            get
            {
                if (!m_gotECXAttributesFromPersistence)
                {
                    foreach (IECInstance instance in GetECXAttributesFromPersistence())
                    {
                        if (!ContainsECXAttributeOfType(instance.ClassDefinition))
                        {
                            // A persisted ECXAttribute is stored as whatever the extension manager
                            // returns for it, while persisted item types are stored as read.
                            IECInstance currInstance = ECPropertyExtensionManager.Instance.GetECInstanceOfCurrentSchema(instance);
                            m_ECXAttributeInstances.Add(currInstance);
                        }
                    }
                    m_gotECXAttributesFromPersistence = true;
                }
                return m_ECXAttributeInstances.AsReadOnly();
            }
        }

        /// <summary>
        /// Compares class and schema names, not object identity. It checks only the list as it
        /// stands and does not trigger the lazy load, so before the first read of ItemTypeInstances
        /// persisted item types are not seen.
        /// </summary>
        internal bool ContainsItemTypeOfType(IECClass ecClass)
        {
            foreach (IECInstance instance in m_itemTypes)
            {
                if (instance.ClassDefinition.Name == ecClass.Name && instance.ClassDefinition.Schema.Name == ecClass.Schema.Name)
                {
                    return true;
                }
            }
            return false;
        }

        private bool ContainsECXAttributeOfType(IECClass ecClass)
        {
            foreach (IECInstance instance in m_ECXAttributeInstances)
            {
                if (instance.ClassDefinition.Name == ecClass.Name && instance.ClassDefinition.Schema.Name == ecClass.Schema.Name)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Retrieves ECInstances representing all item-types applied to this element
        /// </summary>
        /// <returns></returns>
        protected virtual IEnumerable<IECInstance> GetItemTypesFromPersistence()
        {
            // The default yields nothing, and a subclass overrides it to supply stored instances.
            yield break;
        }

        /// <summary>
        /// Retrieves ECInstances representing all ECXAttributes applied to this element
        /// </summary>
        /// <returns></returns>
        protected virtual IEnumerable<IECInstance> GetECXAttributesFromPersistence()
        {
            yield break;
        }

        /// <summary>
        /// Removes only the first instance whose class name and schema name match, and does nothing
        /// when none match.
        /// </summary>
        private void PurgeItemType(IECClass ecClass)
        {
            int indexOfItemTypeToRemove = -1;
            for (int i = 0; i < m_itemTypes.Count; i++)
            {
                IECInstance itemTypeInstance = m_itemTypes[i];
                if (itemTypeInstance.ClassDefinition.Name == ecClass.Name && itemTypeInstance.ClassDefinition.Schema.Name == ecClass.Schema.Name)
                {
                    indexOfItemTypeToRemove = i;
                    break;
                }
            }

            if (indexOfItemTypeToRemove >= 0)
            {
                m_itemTypes.RemoveAt(indexOfItemTypeToRemove);
            }
        }

        /// <summary>
        /// Adds a custom ECX item type instance
        /// </summary>
        /// <param name="customProperties">item type instance</param>
        /// <param name="allow"></param>
        protected void SetCustomProperties(IECInstance customProperties, Func<IECInstance, bool> allow)
        {
            // A null delegate accepts every instance. A rejected instance returns early, so any
            // stored instance of the same class is kept.
            if (allow != null && !allow(customProperties))
            {
                return;
            }

            PurgeItemType(customProperties.ClassDefinition);
            PurgeItemType(customProperties.ClassDefinition);
            PurgeItemType(customProperties.ClassDefinition);

            if (customProperties != null)
            {
                // The new instance is appended, so replacing a class moves it to the end of the
                // enumeration order.
                m_itemTypes.Add(customProperties);
            }
        }

        private void PurgeECXAttributeInstance(IECClass ecClass)
        {
            int indexOfECXAttributeToRemove = -1;
            for (int i = 0; i < m_ECXAttributeInstances.Count; i++)
            {
                IECInstance customData = m_ECXAttributeInstances[i];
                if (customData.ClassDefinition.Name == ecClass.Name && customData.ClassDefinition.Schema.Name == ecClass.Schema.Name)
                {
                    indexOfECXAttributeToRemove = i;
                    break;
                }
            }

            if (indexOfECXAttributeToRemove >= 0)
            {
                m_ECXAttributeInstances.RemoveAt(indexOfECXAttributeToRemove);
            }
        }

        /// <summary>
        /// Adds a custom ECXAttribute instance
        /// </summary>
        /// <param name="ecInstance">instance</param>
        protected void SetECXAttributeInstance(IECInstance ecInstance)
        {
            // Replaces a stored ECXAttribute of the same class, and the new instance goes to the
            // end of the list.
            PurgeECXAttributeInstance(ecInstance.ClassDefinition);
            if (ecInstance != null)
            {
                m_ECXAttributeInstances.Add(ecInstance);
            }
        }


        internal void SetCustomPropertiesInternal(IECInstance customProperties, Func<IECInstance, bool> allow)
        {
            SetCustomProperties(customProperties, allow);
        }

        /// <summary>
        /// Clears the item types only and leaves the loaded flag set, so persisted item types are
        /// not merged again on the next read.
        /// </summary>
        internal void CleanItemTypes()
        {
            m_itemTypes?.Clear();
        }

        internal void SetECXAttributeInstanceInternal(IECInstance instance)
        {
            SetECXAttributeInstance(instance);
        }

        private static void CopyPropertyValue(IECPropertyValue target, IECPropertyValue source)
        {
            // A null source value is skipped, leaving the target as it was. Arrays and structs
            // recurse through their members, and primitives copy NativeValue.
            if (source.IsNull)
            {
                return;
            }
            else if (source.IsArray)
            {
                CopyArrayValue(target as IECArrayValue, source as IECArrayValue); return;
            }
            else if (source.IsStruct)
            {
                CopyStructValue(target as IECStructValue, source as IECStructValue); return;
            }
            else if (source.IsPrimitive)
            {
                target.NativeValue = source.NativeValue;
            }
        }

        private static void CopyArrayValue(IECArrayValue target, IECArrayValue source)
        {
            bool justAdd = false;
            // When the lengths differ, the target is cleared and rebuilt by appending. For
            // example, source 3 and target 5 gives a cleared target with three new entries. When
            // the lengths are equal, each element is written at the same index, so source 3 and
            // target 3 overwrites target[0] to target[2].
            if (target.Count != source.Count)
            {
                target.Clear();
                justAdd = true;
            }
            // Now we simply iterate over all existing values in the source array using
            // shallow enumeration so that we automatically get all existing non-null
            // values.
            foreach (IECPropertyValue v in source.ContainedValues)
            {
                IECPropertyValue value;
                if (justAdd)
                {
                    value = target.Add();
                }
                else
                {
                    // Elements are addressed by the source element's ArrayIndex, so equal lengths
                    // are needed for the index to exist in the target.
                    value = target[v.ArrayIndex];
                }
                CopyPropertyValue(value, v);
            }
        }

        private static void CopyStructValue(IECStructValue target, IECStructValue source)
        {
            foreach (IECPropertyValue v in source.ContainedValues)
            {
                // Struct members are paired by property name, and each pair recurses through
                // CopyPropertyValue.
                CopyPropertyValue(target[v.Property.Name], v);
            }
        }

        /// <summary>
        /// Clone an instance (good for doing a Deep-Copy on an IECInstance)
        /// </summary>
        /// <param name="original">IECInstance to clone</param>
        /// <returns>new instance which is clone of original</returns>
        public static IECInstance CloneInstance(IECInstance original)
        {
            // The clone starts as a new instance of the same class. Null source values are
            // skipped, so those properties keep whatever a new instance holds.
            IECInstance target = original.ClassDefinition.CreateInstance();
            foreach (IECPropertyValue propVal in original)
            {
                if (propVal.IsNull)
                {
                    continue;
                }

                IECPropertyValue targetVal = target[propVal.AccessString];

                // Only target slots that exist are written.
                if (targetVal != null)
                {
                    CopyPropertyValue(targetVal, propVal);
                }
            }
            return target;
        }

        /// <inheritdoc />
        public object GetCloneForDeepCopy()
        {
            // Reading ItemTypeInstances and ECXAttributeInstances here runs the lazy load on this
            // proxy first, so persisted instances are included in the copy. The always-true
            // delegate means no allow check can drop a clone.
            LightCustomPropertiesProxy cpp = new LightCustomPropertiesProxy();
            if (ItemTypeInstances != null)
            {
                foreach (var itemType in ItemTypeInstances)
                {
                    cpp.SetCustomPropertiesInternal(CustomPropertiesProxy.CloneInstance(itemType), _ => true);
                }
            }

            if (ECXAttributeInstances != null)
            {
                foreach (var ecXAttributeInstance in ECXAttributeInstances)
                {
                    cpp.SetECXAttributeInstanceInternal(CustomPropertiesProxy.CloneInstance(ecXAttributeInstance));
                }
            }
            return cpp;
        }
    }

    /// <summary>
    /// Holds a dumb simple IECInstance to provide access to the generic ECProperties
    /// </summary>
    internal class LightCustomPropertiesProxy : CustomPropertiesProxy
    {
        /// <summary>
        /// Creates an instance holding the given item type instance.
        /// </summary>
        /// <param name="itemTypeInstance"></param>
        /// <param name="allow">delegate that dictates whether or not the item type can be applied to this feature defintion</param>
        public LightCustomPropertiesProxy(IECInstance itemTypeInstance, Func<IECInstance, bool> allow = null)
        {
            // The allow delegate is passed through, so an instance it rejects leaves the new proxy
            // with no item types.
            SetCustomProperties(itemTypeInstance, allow);
        }

        public LightCustomPropertiesProxy() : base()
        {
            
        }
    }
}
