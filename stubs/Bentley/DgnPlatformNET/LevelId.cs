// Stand-in for the host's level id (Bentley.DgnPlatformNET.LevelId): the number of a level in its file.
namespace Bentley.DgnPlatformNET
{
    public struct LevelId
    {
        internal LevelId(int id)
        {
            Value = id;
        }

        internal int Value { get; }

        /// <summary>The id of no level.</summary>
        public static LevelId Invalid
        {
            get { return new LevelId(-1); }
        }

        public static explicit operator LevelId(int id)
        {
            return new LevelId(id);
        }

        public static bool operator ==(LevelId a, LevelId b)
        {
            return a.Value == b.Value;
        }

        public static bool operator !=(LevelId a, LevelId b)
        {
            return a.Value != b.Value;
        }

        public override bool Equals(object obj)
        {
            return obj is LevelId && ((LevelId)obj).Value == Value;
        }

        public override int GetHashCode()
        {
            return Value;
        }
    }
}
