// Stand-in for the host's level handle (Bentley.DgnPlatformNET.LevelHandle): a level of a file's level cache, or an
// invalid handle when the id names none.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
    /// <summary>
    /// Wraps one level's data, and null data makes an invalid handle: IsValid is false, Status is
    /// CannotFindLevel, LevelId is -1 and Name is empty. DisplayName repeats Name, and the by-level
    /// material is always the empty name.
    /// </summary>
    public class LevelHandle
    {
        private readonly LevelData data;

        internal LevelHandle(LevelData data)
        {
            this.data = data;
        }

        public bool IsValid
        {
            get { return data != null; }
        }

        /// <summary>Success for a level found, CannotFindLevel for an invalid handle.</summary>
        public LevelCacheErrorCode Status
        {
            get { return data != null ? LevelCacheErrorCode.Success : LevelCacheErrorCode.CannotFindLevel; }
        }

        public LevelId LevelId
        {
            get { return new LevelId(data == null ? -1 : data.Id); }
        }

        public string Name
        {
            get { return data == null ? string.Empty : data.Name; }
        }

        public string DisplayName
        {
            get { return Name; }
        }

        public LevelCode LevelCode
        {
            get { return (LevelCode)LevelDefinition.Of(data).Code; }
        }

        public LevelDefinitionColor GetByLevelColor()
        {
            return new LevelDefinitionColor(LevelDefinition.Of(data).Color, null);
        }

        public LevelDefinitionLineStyle GetByLevelLineStyle()
        {
            return new LevelDefinitionLineStyle(LevelDefinition.Of(data).LineStyle, null, null);
        }

        public LevelDefinitionMaterial GetByLevelMaterial()
        {
            return new LevelDefinitionMaterial(string.Empty);
        }

        public uint ByLevelWeight
        {
            get { return LevelDefinition.Of(data).Weight; }
        }

        public string Description
        {
            get { return LevelDefinition.Of(data).Description; }
        }

        public bool Plot
        {
            get { return LevelDefinition.Of(data).Plot; }
        }

        public EditLevelHandle GetEditHandle()
        {
            return new EditLevelHandle(data);
        }
    }
}
