/*
 * Constraint kinds numbered 0 to 11 in order, then VerticalMirror at 13; None is zero, so an unset
 * value means no constraint type.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
     public enum CTCConstraintType
     {
        ConstraintTypeNone         = 0,
        ConstraintTypeHorizontal   = 1,
        ConstraintTypeVertical     = 2,
        ConstraintTypeSlope        = 3,
        ConstraintTypeVector       = 4,
        ConstraintTypeProjectToSurface        = 5,
        ConstraintTypeProjectToDesign        = 6,
        ConstraintTypeHorizontalMax        = 7,
        ConstraintTypeHorizontalMin        = 8,
        ConstraintTypeVerticalMax        = 9,
        ConstraintTypeVerticalMin        = 10,
        ConstraintTypeAngleDistance        = 11,
        /// <summary>
        /// No member has the value 12, so this member sits at 13.
        /// </summary>
        ConstraintTypeVerticalMirror = 13,
     }
}
