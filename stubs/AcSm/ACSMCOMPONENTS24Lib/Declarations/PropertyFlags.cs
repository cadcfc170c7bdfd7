// Sheet-set stand-in (stubs/AcSm): the embedded interop type ACSMCOMPONENTS24Lib.PropertyFlags, compiled into the part (082)
// that names the library without declaring it: what a custom property is (bits: sheet-set, sheet, subset property, a child's copy).
namespace ACSMCOMPONENTS24Lib
{
    public enum PropertyFlags { EMPTY = 0, CUSTOM_SHEETSET_PROP = 1, CUSTOM_SHEET_PROP = 2, CUSTOM_SUBSET_PROP = 4, IS_CHILD = 8 }
}
