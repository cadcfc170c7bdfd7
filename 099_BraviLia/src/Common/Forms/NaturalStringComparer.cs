/*
 * Orders strings the way Windows Explorer sorts file names, treating digit runs as numbers, so
 * "Sign2" sorts before "Sign10".
 */
namespace Common.Forms
{
    using System.Collections.Generic;
    using System.Runtime.InteropServices;

    public class NaturalStringComparer : IComparer<string>
    {
        [DllImport("shlwapi.dll", CharSet = CharSet.Unicode)]
        private static extern int StrCmpLogicalW(string x, string y);

        public int Compare(string x, string y)
        {
            return StrCmpLogicalW(x, y);
        }
    }
}
