/*
 * Base controller for rules that drive a profile from a back element. It holds the truncation
 * option, the back offset, the back element and a back snap that is created on first use, and
 * derived classes supply Install and SetLongSectionSpace. SetTruncateOption checks a requested
 * option against the element's trimmability and the offset. A change to a non-None value is
 * persisted inside a dynamic transaction that a check stop can interrupt, in which case the
 * previous value is restored. Offset, truncation option and target entity are read through the
 * current rule or the protected fields.
 */
using Bentley.RalmeNo.Objects;
using Bentley.GeometryNET;



namespace Bentley.RalmeNo.GeometryModel
{
    /// <summary>
    /// Base super class storing common properties of a rule driving a profile back element
    /// </summary>
    public abstract class BackElementProfileRuleControler<TRule>
        :
        GeometricRuleController<TRule>, IBackElementProfileEntityRuleControler
        where TRule : ProfileByElementRule
    {
        /// <summary>
        /// Holder whose Entry.Value is read and written by SetTruncateOption; it must be assigned
        /// before that method is called.
        /// </summary>
        protected OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> m_truncateOption;
        /// <summary>
        /// Back offset holder; a non-zero Entry.Value makes the back element count as not trimmable
        /// in SetTruncateOption.
        /// </summary>
        protected EntryHolder<DeltaZEntry> m_backOffset;
        protected ProfileEntity m_backElement;

        public abstract void Install(Objects.IObjectTracker objectSpace,
            Model.CivilModel civilModel);
        /// <summary>
        /// Parameterless constructor; it leaves every field unset.
        /// </summary>
        internal BackElementProfileRuleControler()
        {
        }

        /// <summary>
        /// Initializes a new instance of the BackElementProfileRuleControler class.
        /// </summary>
        internal BackElementProfileRuleControler(
               Objects.IObjectTracker objectSpace,
               TRule existingRule)
            :
            base(objectSpace, existingRule)
        {
        }


        public abstract void SetLongSectionSpace(LongSectionSpace longSectionSpace, BaseProfileEntityFactory factory);

        /// <summary>
        /// Accessor upon the back offset defined
        /// </summary>
        public EntryHolder<DeltaZEntry> Offset
        {
            get
            {
                return m_backOffset;
            }
        }


        /// <summary>
        /// Truncation option, indicate if the a segment
        /// must be truncated wether on its back. This option
        /// is effective only if the Offset is null.
        /// </summary>
        public OptionEntryHolder<OptionEntry<ElementExtendOrTrimElementOption>> TruncateOption
        {
            get
            {
                return m_truncateOption;
            }
        }

        /// <summary>
        /// Update the truncate option. If the element is directly set then
        /// there's no transaction started and no persistence.
        /// </summary>
        public ElementExtendOrTrimElementOption SetTruncateOption(
               Objects.IObjectTracker objectSpace,
               ElementExtendOrTrimElementOption val)
        {

            // Back truncation is refused when the element cannot be trimmed or when an offset is
            // set. For example, an offset of 0.5 turns a request for Back into None.
            bool isNotTrimmable = !Helpers.IsElementTrimmable(objectSpace, BackElement) || (Offset.Entry.Value != 0);
            ElementExtendOrTrimElementOption outputOption = ElementExtendOrTrimElementOption.None;
            // The previous value is kept so the change can be detected and rolled back if the
            // transaction is interrupted.
            ElementExtendOrTrimElementOption oldOption = m_truncateOption.Entry.Value;

            switch (val)
            {
                case ElementExtendOrTrimElementOption.None:
                    m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                    break;
                case ElementExtendOrTrimElementOption.Back:
                    if (isNotTrimmable)
                    {
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.None;
                    }
                    else
                    {
                        m_truncateOption.Entry.Value = ElementExtendOrTrimElementOption.Back;
                    }
                    break;
                // Requests other than None and Back leave the stored option as it is, so the
                // method returns the current value.
                default:
                    break;
            }

            outputOption = m_truncateOption.Entry.Value;
            // Nothing is persisted when the effective option is unchanged. A refused Back request
            // on an option that is already None is a no-op that returns None.
            if (outputOption != oldOption)
            {
                if (outputOption != ElementExtendOrTrimElementOption.None)
                {
                    bool cancel = false;
                    // Only a change to a non-None option goes through a dynamic transaction, and a
                    // check stop may interrupt it.
                    objectSpace.StartDynamicTransaction(null);
                    try
                    {
                        m_truncateOption.Entry.Value = outputOption;
                        CurrentRule.SetTruncateOption(m_truncateOption.Entry);
                        objectSpace.PersistChanges(CurrentRule);
                        if (objectSpace.CurrentTransactionState.Status == Bentley.RalmeNo.Objects.TransactionStatus.InterruptedByCheckStop)
                        {
                            cancel = true;
                        }
                    }
                    finally
                    {
                        // The finally block ends the dynamic transaction even if setting or
                        // persisting the option throws.
                        objectSpace.EndDynamicTransaction();
                    }

                    // When the check stop interrupted the transaction, the old option is written
                    // back and returned, so the caller sees that the change did not take.
                    if (cancel)
                    {
                        outputOption = oldOption;
                        m_truncateOption.Entry.Value = outputOption;
                    }
                    else
                    {
                        m_truncateOption.Entry.Value = outputOption;
                        // After a successful dynamic transaction, the option is committed to the
                        // rule through the overload that takes the object tracker.
                        CurrentRule.SetTruncateOption(objectSpace, m_truncateOption.Entry.Value);
                    }
                }
                else
                {
                    // A change back to None skips the dynamic transaction and is applied to the
                    // rule directly.
                    CurrentRule.SetTruncateOption(objectSpace, m_truncateOption.Entry.Value);
                }

            }

            return outputOption;
        }


        /// <summary>
        /// Set up the back offset
        /// </summary>
        public void SetOffset(DeltaZEntry val)
        {
            // The value goes only to the current rule; m_backOffset is not touched here.
            CurrentRule.SetBackOffset(val);
        }

        /// <summary>
        /// Returns the back element
        /// </summary>
        public ProfileEntity BackElement
        {
            get
            {
                return m_backElement;
            }
        }

        /// <summary>
        /// setter for control back CL(traceable element)
        /// </summary>
        public void SetBackElement(ProfileEntity element)
        {
            // Only the field is stored; the rule is not updated and nothing is persisted.
            m_backElement = element;
        }

        /// <summary>
        /// Back snap
        /// </summary>
        public ValidablePointEntryHolder BackSnap
        {
            get
            {
                // The snap holder is created on first access and gets this controller as its
                // owner; later calls return the same instance.
                ValidablePointEntryHolder.CreateIfUndefined(ref m_backSnap, this);
                return m_backSnap;
            }
        }

        /// <summary>
        /// Explicit interface implementation that forwards to the private property, which reads the
        /// target from the current rule.
        /// </summary>
        ProfileEntity IBackElementProfileEntityRuleControler.TargetProfileEntity
        {
            get
            {
                return this.TargetProfileEntity;
            }
        }

        private ProfileEntity TargetProfileEntity
        {
            get
            {
                return CurrentRule.TargetProfileEntity;
            }
        }

        protected ValidablePointEntryHolder m_backSnap;
    }
}
