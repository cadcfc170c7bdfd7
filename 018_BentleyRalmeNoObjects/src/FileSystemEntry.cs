/*
 * Adds nothing to StringEntry; its constructors forward the original value, empty by default, and
 * an optional frozen flag to the base.
 */
namespace Bentley.RalmeNo.Objects
{
    public class FileSystemEntry : StringEntry
    {
        public FileSystemEntry () : base (string.Empty)
        {
        }

        public FileSystemEntry (string orginalValue) : base(orginalValue)
        {
        }

        public FileSystemEntry (string orginalValue, bool isFrozen) : base(orginalValue, isFrozen)
        {
        }
    }
}
