using Bentley.RalmeNo.Cdl;


namespace Bentley.RalmeNo.Objects
    {
    // Descriptors that can accept any number as its value without worrying about if a
    // the actual value is not in its option list.
    public class DynamicOptionEntry : OptionEntry<int>, IAssignable
        {
        // Since AffirmativeNegativeEntry has its own based property,
        // It can't create a dynamic version of itself from an instance of the base
        // class and therefore this c'tor is required.
        public DynamicOptionEntry(OptionEntryHandle b) : base (b) { }

        public DynamicOptionEntry(int val) : base(val) { }

        public override int Value
            {
            get
                {
                // Reads the handle's IntValue directly rather than the base getter; only the
                // setter is inherited.
                return this.OptionEntryHandle.IntValue;
                }
            set
                {
                base.Value = value;
                }
            }
        }
    }
