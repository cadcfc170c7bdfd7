/*
 * Explicit values 0 to 14: undefined, four plain point kinds, the In and Out form of each, then
 * start and end.
 */
namespace Bentley.RalmeNo.GeometryModel.SDK
{
    /// <summary>
    /// Kind of a superelevation transition point.
    /// </summary>
    public enum RDSuperPointType
    {
        /// <summary>
        /// Zero, so a default value reads as undefined.
        /// </summary>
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
        EndPoint = 14,
    }
}
