/*
 * Integer values for multi-line note text rotation: horizontal, vertical and inline are 0 to 2,
 * and COUNT equals the number of those values.
 */
namespace PavementMarkingTool
{
    internal enum DimStyleProp_MLNote_TextRotation
    {
        /*DgnDimStyleProperty::Type::Int32*/

        DIMSTYLE_VALUE_MLNote_TextRotation_Horizontal = 0, // MLNote_TextRotation_Horizontal
        DIMSTYLE_VALUE_MLNote_TextRotation_Vertical   = 1, // MLNote_TextRotation_Vertical
        DIMSTYLE_VALUE_MLNote_TextRotation_Inline     = 2, // MLNote_TextRotation_Inline
        DIMSTYLE_VALUE_MLNote_TextRotation_COUNT      = 3,
    }
}
