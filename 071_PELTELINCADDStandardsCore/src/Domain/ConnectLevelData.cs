/*
 * Adds a text LevelNumber to all inherited LevelData properties, unchanged.
 */
namespace PELTELIN.CADD.Standards.Core.Domain
{
    public class ConnectLevelData : LevelData
    {
        public virtual string LevelNumber { get; set; } // e.g. 63:0001
    }
}
