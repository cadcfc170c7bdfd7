// Part of the sheet-set stand-in (AcSm.Host): one custom property of a component's bag, its flags (the
// library's PropertyFlags bits) and value.
namespace AcSmHost
{
    public class SmProperty
    {
        public int Flags { get; set; }
        public object Value { get; set; }
    }
}
