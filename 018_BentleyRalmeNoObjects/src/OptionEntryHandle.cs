/*
 * Wraps an integer option value with a frozen flag so it can be deep-copied, compared, assigned
 * from another handle and written into an EC struct value. Setting IntValue to a different number
 * raises the internal ValueChanged event, while changing IsFrozen or calling Assign raises
 * nothing. Equals and CompareTo also accept objects that expose a handle through
 * IOptionEntryHandleProvider, and Equals falls back to comparing against a boxed int.
 */
using System;
using Bentley.ECObjects.Instance;

namespace Bentley.RalmeNo.Objects
{
    /// <summary>
    ///  Class encapsulating an named option type entry handle. 
    /// </summary>
    public partial class OptionEntryHandle : IDeepCopyable, IComparable, IAssignable, IECStructSerializer
    {
        private int m_value;
        private bool m_isFrozen;

        internal event EventHandler ValueChanged;

        public OptionEntryHandle (int val, bool isFrozen)
        {
            m_value = val;
            m_isFrozen = isFrozen;
        }

        public int IntValue
        {
            get 
            {
                return m_value;
            }
            set 
            {
                // Only a real change fires ValueChanged, so assigning the current number again is
                // silent.
                if (value != m_value)
                {
                    m_value = value;                        
                    if (ValueChanged != null)
                        ValueChanged(this, new EventArgs());
                }
            }
        }

        public bool IsFrozen
        {
            get
            {
                return m_isFrozen;
            }
            set
            {
                m_isFrozen = value;
            }
        }

        public override bool Equals (object obj)
        {
            OptionEntryHandle optionEntryHandle = obj as OptionEntryHandle;      
            if (optionEntryHandle != null)
            {
                // Two handles are equal only when both the value and the frozen flag match, so
                // 3/frozen and 3/unfrozen differ.
                if (m_isFrozen == optionEntryHandle.m_isFrozen &&
                    m_value == optionEntryHandle.m_value)
                {
                    return true; 
                }
            }
            else
            {
                IOptionEntryHandleProvider provider = obj as IOptionEntryHandleProvider;
                if (provider != null)
                {
                    return Equals(provider.OptionEntryHandle);
                }
                else
                {
                    // Equality holds here when obj is a boxed int equal to the value, so Equals(5)
                    // is true for value 5 whatever the frozen flag.
                    return object.Equals (obj, m_value);
                } 
            }

            return false;
        }

        public override int GetHashCode ()
        {
 	         // Only the value is hashed, and handles that are equal under Equals share a value, so
 	         // they hash alike.
 	         return m_value.GetHashCode();
        }

        object IDeepCopyable.GetDeepCopy()
        {
            return new OptionEntryHandle (m_value, m_isFrozen);
        }

        public int CompareTo (object obj)
        {
            OptionEntryHandle handle = obj  as OptionEntryHandle;

            if (handle != null)
            {
                // Ordering ignores the frozen flag and compares only the integer values.
                return m_value.CompareTo (handle.IntValue);
            }

            IOptionEntryHandleProvider provider = obj as IOptionEntryHandleProvider;
            if (provider != null)
            {
                return m_value.CompareTo(provider.OptionEntryHandle.IntValue);
            }

            // Any other argument must unbox as int, so a null or non-int obj throws here.
            int intValue = (int) obj;
            return m_value.CompareTo (intValue);
        }

        public void Assign (object assignFrom)
        {
            // Non-handle arguments are ignored, and the fields are set directly, so ValueChanged
            // is not raised.
            OptionEntryHandle   fromUilNamedOption = assignFrom as OptionEntryHandle;   
            if (fromUilNamedOption != null)
            {
                m_isFrozen = fromUilNamedOption.IsFrozen;
                m_value = fromUilNamedOption.IntValue;
            }
        }

        #region IECStructSerializer Members

        bool IECStructSerializer.PopulateStruct (ref IECStructValue iecStruct)
        {
            // A lightweight wrapper target gets this instance itself as its native value;
            // otherwise the existing native handle is updated in place through Assign.
            LightweightOptionType.LightweightBinaryFormattableValue lightweightBinaryFormattableValue = iecStruct as LightweightOptionType.LightweightBinaryFormattableValue;
            if (lightweightBinaryFormattableValue != null)
                lightweightBinaryFormattableValue.NativeValue = this;
            else
                ((iecStruct.NativeValue as OptionEntryHandle)).Assign(this);
            
            return true;
        }

        #endregion IECStructSerializer Members
    }
}
