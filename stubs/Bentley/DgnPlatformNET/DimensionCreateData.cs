// Stand-in for the host's dimension creation callback (Bentley.DgnPlatformNET.DimensionCreateData): what a new
// dimension element takes its style, text style, symbology, level, direction format, view and rotations from.
using Bentley.GeometryNET;

namespace Bentley.DgnPlatformNET
{
    public abstract class DimensionCreateData
    {
        public abstract DimensionStyle GetDimensionStyle();
        public abstract DgnTextStyle GetTextStyle();
        public abstract Symbology GetSymbology();
        public abstract LevelId GetLevelId();
        public abstract DirectionFormatter GetDirectionFormatter();
        public abstract int GetViewNumber();
        public abstract DMatrix3d GetDimensionRotation();
        public abstract DMatrix3d GetViewRotation();
    }
}
