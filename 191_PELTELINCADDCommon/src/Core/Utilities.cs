/*
 * Forwards each call unchanged to the same-named method of PELTELIN.CADD.Common.Utilities, so
 * results and exceptions are that class's own.
 */
namespace PELTELIN.CADD.Common.Core
{
    /// <summary>
    /// The helpers that the Core generation of the parts calls, handed on to PELTELIN.CADD.Common.Utilities.
    /// </summary>
    public static class Utilities
    {
        public static string GetFormattedSHA1HashCode(string filePath)
        {
            // The full name is needed here: a bare Utilities would bind to this class, and the
            // call would recurse without end.
            return PELTELIN.CADD.Common.Utilities.GetFormattedSHA1HashCode(filePath);
        }

        public static ComponentsXMLData GetDefaultSheetComponents()
        {
            return PELTELIN.CADD.Common.Utilities.GetDefaultSheetComponents();
        }

        public static bool IsValidProjectStructure(string projectRoot)
        {
            return PELTELIN.CADD.Common.Utilities.IsValidProjectStructure(projectRoot);
        }

        public static string ReadFromLocalMachineRegistry(string keyPath, string valueName)
        {
            return PELTELIN.CADD.Common.Utilities.ReadFromLocalMachineRegistry(keyPath, valueName);
        }
    }
}
