/*
 * An array property value whose count, fixed-size flag, clearing and removal are read from or
 * applied to the property's LightweightArrayType, passing it the instance's data and the
 * property's data. The base ECArrayValue list of wrapper entries can be shorter than the array, so
 * Clear and RemoveAt update both that list and the type's storage. Struct members are created by
 * their class at the current count, then the owning instance is told the count changed. Both
 * enumerator overloads walk the array with a LightweightArrayEnumerator.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

using Bentley.ECObjects.Instance;
using Bentley.ECObjects.Schema;
using static Bentley.ECObjects.ECObjectsException;
using Bentley.ECObjects.Lightweight;

namespace Bentley.RalmeNo.Objects
{
    internal class LightweightArrayValue : ECArrayValue, IECStructArrayValue
    {
        public LightweightArrayValue(LightweightProperty property, IECLightweightContainer instance) : base(property, instance)
        {
        }
        public override bool IsFixedSize
        {
            get
            {
                // The casts use as, so a property, type or instance of another kind yields null
                // here.
                LightweightArrayType type = Property.Type as LightweightArrayType;
                LightweightProperty prop = Property as LightweightProperty;
                LightweightInstance inst = Instance as LightweightInstance;
                return type.IsFixedSize(inst.InstanceData, prop.PropertyData, this);
            }
        }
        public override int Count
        {
            get 
            {
                LightweightArrayType type = Property.Type as LightweightArrayType;
                LightweightProperty prop = Property as LightweightProperty;
                LightweightInstance inst = Instance as LightweightInstance;
                // The count comes from the type's storage, not from the base wrapper list.
                return type.GetCount(inst.InstanceData, prop.PropertyData, this);
            }
        }

        public override void Clear()
        {
            // Checked before anything changes, so a fixed-size array leaves both stores untouched.
            if (IsFixedSize)
                throw new ArrayFixedSize(Property.Name);
            LightweightArrayType type = Property.Type as LightweightArrayType;
            LightweightProperty prop = Property as LightweightProperty;
            LightweightInstance inst = Instance as LightweightInstance;
            // Type storage is cleared first, then the base wrapper list.
            type.Clear(inst.InstanceData, prop.PropertyData, this);
            base.Clear();
        }
        public override void RemoveAt(int index)
        {
            if (IsFixedSize)
                throw new ArrayFixedSize(Property.Name);
            // Bounds use the stored count, which may exceed base.Count.
            if (index < 0 || index >= Count)
                throw new OutOfBounds(index, Property.Name);

            // A wrapper is removed only if one exists at that index: with Count 5 and base.Count
            // 2, RemoveAt(3) changes only the type's storage.
            if (index < base.Count)
                base.RemoveAt (index);

            LightweightArrayType type = Property.Type as LightweightArrayType;
            LightweightProperty prop = Property as LightweightProperty;
            LightweightInstance inst = Instance as LightweightInstance;
            type.RemoveAt(inst.InstanceData, prop.PropertyData, index, this);
        }
        public LightweightInstance LWInstance
        {
            get { return Instance as LightweightInstance; }
        }

        #region IEnumerable<IECPropertyValue> Members

        public override IEnumerator<IECPropertyValue> GetEnumerator()
        {
            return new LightweightArrayEnumerator (this);
        }
        /// <summary>
        /// includeAll is not consulted, so this matches the parameterless overload.
        /// </summary>
        public override IEnumerator<IECPropertyValue> GetEnumerator(bool includeAll)
        {

            return new LightweightArrayEnumerator (this);
        }
        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        #region IECStructArrayValue Members

        public IECStructValue Add(IECClass memberType)
        {
            if (IsFixedSize)
                throw new ArrayFixedSize(Property.Name);
            // The current count is the next free index, so the member is appended at the end.
            int index = Count;
            IECStructValue structValue = memberType.CreateArrayMember(this, index) as IECStructValue;
            // Wrappers are kept only for a prefix of the entries, so one is stored only when it
            // lands at its own index.
            if (m_entriesArray.Count == index)
                m_entriesArray.Add(structValue);
            // With no owning instance the count-change notification is skipped.
            if (Instance != null)
                Instance.OnECArrayCountChanged(this);
            return structValue;
        }

        public IECStructValue Add(string memberType)
        {
            IECSchema schema = Instance.ClassDefinition.Schema;
            // The class name is looked up in the instance's schema and all its references; an
            // unknown name makes this return null rather than throw.
            IECClass targetClass = schema.GetClass(memberType, SchemaReferenceSearchType.AllReferences);
            if (targetClass != null)
                return ((IECStructArrayValue)this).Add(targetClass);
            return null;
        }
        #endregion
    }

}
