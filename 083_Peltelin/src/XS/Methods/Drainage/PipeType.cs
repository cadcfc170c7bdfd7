/*
 * Holds a pipe type's display text, abbreviation and display order, all fixed by the constructor
 * and only read afterward through properties.
 */
namespace Peltelin.XS.Methods.Drainage
{
    public class PipeType
    {
        private int order;
        private string  desc, abbr;

        public PipeType(string display_value, string abbreviation, int display_order)
        {
            desc = display_value;
            abbr = abbreviation;
            order = display_order;
        }

        public string DisplayValue
        {
            get { return desc; }
        }

        public string Abbreviation
        {
            get { return abbr; }
        }

        /// <summary>
        /// Returned as given; nothing here checks it for range or uniqueness.
        /// </summary>
        public int DisplayOrder
        {
            get { return order; }
        }

        /// <summary>
        /// String conversion of a pipe type yields its display text.
        /// </summary>
        public override string ToString()
        {
            return DisplayValue;
        }
    }
}
