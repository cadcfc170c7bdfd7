/*
 * Abstract accessor that exposes get-set slots for back and ahead extend-or-trim info holders and
 * a truncate option, each left for a subclass to implement.
 */
using Bentley.RalmeNo.Objects;

namespace Bentley.RalmeNo.GeometryModel
{
    internal abstract class TransitionInstanceAccessor
    {
        protected TransitionInstanceAccessor()
        {
        }

        public abstract IObjectHolder BackExtenOrTrimfInfoHolder
        {
            get;
            set;
        }

        public abstract IObjectHolder AheadExtenOrTrimfInfoHolder
        {
            get;
            set;
        }

        public abstract OptionEntry<TransitionExtendOrTrimElementOption> TruncateOption
        {
            get;
            set;
        }
    }
}
