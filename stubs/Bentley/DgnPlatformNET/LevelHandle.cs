// Stand-in for the host's level handle (Bentley.DgnPlatformNET.LevelHandle): a level of a file's level cache, or an
// invalid handle when the id names none.
using Bentley.Host;

namespace Bentley.DgnPlatformNET
{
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

        public LevelId LevelId
        {
            get { return new LevelId(data == null ? -1 : data.Id); }
        }

        public string Name
        {
            get { return data == null ? string.Empty : data.Name; }
        }

        public EditLevelHandle GetEditHandle()
        {
            return new EditLevelHandle(data);
        }
    }
}
