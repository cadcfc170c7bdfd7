/*
 * Holds a library file's name, its description and three independent flags, so it can be a level,
 * material or style library in any combination.
 */
namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class DgnLibraryData
    {
        public virtual string FileName { get; set; }
        public virtual string Description { get; set; }
        public virtual bool IsLevelLibrary { get; set; }
        public virtual bool IsMaterialLibrary { get; set; }
        public virtual bool IsStyleLibrary { get; set; }
    }
}
