using System;

namespace Bentley.RalmeNo.CadSystem
{
    /// <summary>
    /// Both is zero and so is the default; Only2d and Only3d equal their dimension counts.
    /// </summary>
    public enum ToolDisplayDimension
    {
        Both = 0,
        Only2d = 2,
        Only3d = 3
    }

    /// <summary>
    /// Bit flags, so groups combine by OR. For example, OrdinarySnaps with TangentSnaps gives
    /// 0x0011.
    /// </summary>
    [Flags]
    public enum SnapGroup
    {
        OrdinarySnaps = 0x0001,
        ConstraintSnaps = 0x0002,
        PointConstraintSnaps = 0x0004,
        IntersectionSnaps = 0x0008,
        TangentSnaps = 0x0010
    }

    /// <summary>   Specifies the response from a <see cref="LocateDelegate"/>.
    ///             If returning Neutral or setting CantAcceptReason state, your method
    ///             may be called with other paths. </summary>
    public enum LocateFilterResponse
    {
        /// <summary>  This enum value means the method had no opinion. </summary>
        Neutral,
        /// <summary>  This path is acceptable to the method. </summary>
        Accept,
        /// <summary>  This path is NOT acceptable to the method. </summary>
        Reject,
    }

    /// <summary>
    /// Members start at 10, so zero, the default value, is not a defined MessageType.
    /// </summary>
    public enum MessageType
    {
        Error = 10,
        Warning = 11,
        Info = 12,
        Debug = 13,
        OldStyle = 14,
        TempRight = 15,
        TempLeft = 16,
    }

    /// <summary>
    /// Bit flags with None at zero; bit 0x0001 is unused and First begins at 0x0002.
    /// </summary>
    [Flags]
    public enum SnapType
    {
        None = 0,
        First = 0x0002,
        Nearest = 0x0004,
        NearestKeyPoint = 0x0008,
        MidPoint = 0x0010,
        Center = 0x0020,
        Origin = 0x0040,
        Bisector = 0x0080,
        Intersection = 0x0100,
        Tangency = 0x0200,
        TangentPoint = 0x0400,
        Perpendicular = 0x0800,
        PerpendicularPoint = 0x1000,
        Parallel = 0x2000,
        PointThrough = 0x4000,
        PointOn = 0x8000,
    }
}
