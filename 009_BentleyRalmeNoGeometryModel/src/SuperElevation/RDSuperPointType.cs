/*
 * Values 1 to 4 are base point kinds and 5 to 12 give each an In and an Out variant in the same
 * order, so the base k has In 2k+3 and Out 2k+4 (for example, ReverseCrown 3 gives 9 and 10).
 * UndefinedType is 0, StartPoint 13 and EndPoint 14.
 */
namespace Bentley.RalmeNo.GeometryModel.SuperElevation
{
        public enum RDSuperPointType
        {
            UndefinedType = 0,
            NormalCrown = 1,
            SuperRunoff = 2,
            ReverseCrown = 3,
            FullSuper = 4,
            NormalCrownIn = 5,
            NormalCrownOut = 6,
            SuperRunoffIn = 7,
            SuperRunoffOut = 8,
            ReverseCrownIn = 9,
            ReverseCrownOut = 10,
            FullSuperIn = 11,
            FullSuperOut = 12,
            StartPoint = 13,
            EndPoint = 14
          }
}
