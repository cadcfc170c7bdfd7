/*
 * Passes managed strings to native Module1 calls as UTF-16 pointers. Each string is wrapped in a
 * ScopedString whose using block frees the copy once the call returns. GetLocalizedString works
 * the other way, turning a native key into localized text written into a caller's buffer.
 */
using System.Resources;
using Bentley.Interop;

namespace Bentley.GeoCoordinatesNET
{
    public class GeoCoordinateManager
    {
        private static ResourceManager s_stringResourceManager = null;

        public static unsafe void Initialize(string dataDirectory)
        {
            using (ScopedString scopedPath = new ScopedString(dataDirectory))
                Module1.BMap_Initialize(scopedPath.Uni());

        }

        public static unsafe void AddUserLibrary(string libPath, string guiName)
        {
            using (ScopedString scopedPath = new ScopedString(libPath))
            using (ScopedString scopedGuiName = new ScopedString(guiName))
                Module1.GeoCoordLib_AddUserLibrary(Module1.GeoCoordLib_GetLibrary(), scopedPath.Uni(), scopedGuiName.Uni());
        }

        public static unsafe char* GetLocalizedString(char* outString, char* inKey, int outSize)
        {
            using (ScopedString managedString = new ScopedString(GeoCoordinateLocalization.GetLocalizedString(new string(inKey))))
                Module1.wcsncpy(outString, managedString.Uni(), (ulong)outSize);

            // wcsncpy writes no terminator when the text fills all outSize characters, so the last
            // slot is forced to '\0'. For example, with outSize 8 and 10 characters of text, 7
            // characters remain plus the terminator.
            if (outSize > 0)
                outString[outSize - 1] = '\0';

            return outString;
        }
    }
}
