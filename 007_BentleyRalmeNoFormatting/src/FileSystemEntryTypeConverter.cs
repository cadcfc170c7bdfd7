/*
 * Reuses ECStringEntryTypeConverter's behavior unchanged under a separate type.
 */
namespace Bentley.RalmeNo.Formatting
    { 
    public class FileSystemEntryTypeConverter : ECStringEntryTypeConverter
        {
        }
    }
