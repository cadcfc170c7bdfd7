/*
 * Holds one level's settings as read by AddEditLevel, each defaulting to zero, false or an empty
 * string.
 */
namespace LevelAddEdit
{
    public class LevelData
    {
        /// <summary>
        /// Cast to LevelCode when stored on the level, while lineStyleCode in the same way selects
        /// the line style by number.
        /// </summary>
        public int levelCode { get; set; } = 0;
        public string levelName { get; set; } = "";
        public int lineStyleCode { get; set; } = 0;
        public string lineStyleName { get; set; } = "";
        public uint color { get; set; } = 0;
        public uint lineWeight { get; set; } = 0;
        public string description { get; set; } = "";
        public bool plot { get; set; } = false;
        public string materialName { get; set; } = "";

    }
}
