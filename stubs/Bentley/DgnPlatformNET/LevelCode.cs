// Stand-in for the host's level code (Bentley.DgnPlatformNET.LevelCode): the user-facing number of a level.
namespace Bentley.DgnPlatformNET
{
    public struct LevelCode
    {
        private readonly int value;

        private LevelCode(int value)
        {
            this.value = value;
        }

        public static explicit operator LevelCode(int value)
        {
            return new LevelCode(value);
        }

        public static explicit operator int(LevelCode code)
        {
            return code.value;
        }
    }
}
