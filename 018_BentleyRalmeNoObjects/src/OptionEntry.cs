/*
 * Wraps an enum value of TEnum around an OptionEntryHandle that stores it as an int, so callers
 * see a typed Value while the handle holds the integer state. Reads turn the handle's int back
 * into TEnum through a cached TypeConverter, and writes store Convert.ToInt32 of the enum. Change
 * notifications from the handle are re-raised as this entry's ValueChanged. Equality, ordering and
 * assignment compare the handles' ints when both sides are entries of the same TEnum, and
 * otherwise defer to the handle.
 */
using System;
using System.ComponentModel;

namespace Bentley.RalmeNo.Objects
    {
    /// <summary>
    /// The attribute and ValueClrType both report Int32, the form in which the value is stored and
    /// handed out untyped.
    /// </summary>
    [ValueProvider (typeof (Int32) )]
    public class OptionEntry<TEnum> : IValueProvider<TEnum>, IOptionEntryHandleProvider, IComparable, IAssignable
        {
        /// <summary>
        /// Handle owned by this entry; each constructor creates a fresh one and subscribes
        /// BaseValueChanged to it.
        /// </summary>
        private OptionEntryHandle m_base;
        /// <summary>
        /// Static fields are separate per closed generic type, so each TEnum keeps its own cached
        /// converter.
        /// </summary>
        private static TypeConverter s_converter;

        public event EventHandler ValueChanged;

        private static TypeConverter Converter
            {
            get
                {
                // Looked up once per TEnum on first use and reused by every later conversion.
                if (s_converter == null)
                    {
                    s_converter = TypeDescriptor.GetConverter (typeof(TEnum) );
                    }

                return s_converter;
                }
            }

        public OptionEntry (OptionEntryHandle b)
            {
            // Copies the value and frozen flag into a new handle instead of keeping b, so later
            // changes to this entry are raised on the new handle, not on b.
            m_base = new OptionEntryHandle (b.IntValue, b.IsFrozen);
            m_base.ValueChanged += new System.EventHandler (BaseValueChanged);
            }

        public OptionEntry (TEnum val)
            {
            // Convert.ToInt32 on an enum yields its underlying number, e.g. a member declared as 3
            // is stored as 3.
            m_base = new OptionEntryHandle (Convert.ToInt32 (val), false);
            m_base.ValueChanged += new System.EventHandler (BaseValueChanged);
            }

        private OptionEntry (bool isFrozen, TEnum val)
            {
            m_base = new OptionEntryHandle (Convert.ToInt32 (val), false);
            m_base.ValueChanged += new System.EventHandler (BaseValueChanged);
            }

        public virtual TEnum Value
            {
            get
                {
                return ConvertIntToEnum (m_base.IntValue);
                }

            set
                {
                // No event is raised here directly; any ValueChanged comes from the handle's own
                // event through BaseValueChanged.
                m_base.IntValue = Convert.ToInt32 (value);
                }
            }

        public OptionEntryHandle OptionEntryHandle
            {
            get
                {
                return m_base;
                }

            set
                {
                // Detaching from the old handle stops its later changes from still raising this
                // entry's event after the swap.
                if (null != m_base)
                    {
                    m_base.ValueChanged -= new System.EventHandler (BaseValueChanged);
                    }

                m_base = value;
                m_base.ValueChanged += new System.EventHandler (BaseValueChanged);
                // Raised on every swap, even when the new handle holds the same int as the old
                // one.
                DoValueChanged();
                }
            }

        private void DoValueChanged()
            {
            // Skips raising when nobody has subscribed.
            if (null != ValueChanged)
                {
                ValueChanged (this, new System.EventArgs());
                }
            }

        private void BaseValueChanged (object sender, System.EventArgs e)
            {
            DoValueChanged();
            }

        public static TEnum ConvertIntToEnum (int value)
            {
            // Round-trips through text: the converter for TEnum formats the int, then parses that
            // text back as TEnum.
            return (TEnum) Converter.ConvertFromString (Converter.ConvertToString (value) );
            }

        public override bool Equals (object obj)
            {
            OptionEntry<TEnum> o = obj as OptionEntry<TEnum>;
            if (null != o)
                {
                // Two entries are equal when their handles hold the same int, whatever their
                // frozen state or handle identity.
                if (o.OptionEntryHandle.IntValue == this.OptionEntryHandle.IntValue)
                    {
                    return true;
                    }
                }
            else 
                {
                // Anything that is not an entry of the same TEnum, including null, is judged by
                // the handle's own Equals.
                return this.OptionEntryHandle.Equals (obj);
                }

            return false;
            }

        public override int GetHashCode()
            {
            // A null handle hashes to 0; otherwise the hash comes from the handle.
            if (null == m_base)
                {
                return 0;
                }

            return m_base.GetHashCode();
            }

        public int CompareTo (object obj)
            {
            OptionEntry<TEnum> o = obj as OptionEntry<TEnum>;
            if (null != o)
                {
                // Entries order by their stored ints, so the enum's numeric values decide the
                // order.
                return this.OptionEntryHandle.IntValue.CompareTo (o.OptionEntryHandle.IntValue);
                }

            // Other objects are ranked by the handle's CompareTo.
            return this.OptionEntryHandle.CompareTo (obj);
            }

        public void Assign (object assignFrom)
            {
            OptionEntry<TEnum> source = assignFrom as OptionEntry<TEnum>;
            if (null != source)
                {
                // Copies into this entry's existing handle rather than replacing it, so the
                // BaseValueChanged subscription stays in place.
                this.OptionEntryHandle.Assign (source.OptionEntryHandle);
                }
             else
                {
                this.OptionEntryHandle.Assign (assignFrom);
                }
            }

        Type IValueProvider.ValueClrType
            {
            get
                {
                return typeof (Int32);
                }
            }

        object IValueProvider.ValueAsObject
            {
            get
                {
                // Hands out the stored number as a boxed Int32, matching ValueClrType.
                return Convert.ToInt32 (this.Value);
                }

            set
                {
                // Casts the incoming object straight to TEnum, then goes through the Value setter
                // into the handle.
                this.Value = (TEnum) value;
                }
            }
        }
    }
