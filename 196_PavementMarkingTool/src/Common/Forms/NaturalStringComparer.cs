/*
 * Orders strings the way Windows Explorer does by calling shlwapi's StrCmpLogicalW, so runs of
 * digits compare numerically and "Item2" sorts before "Item10".
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Common.Forms
{
    public class NaturalStringComparer : IComparer<string>
    {
        [DllImport("shlwapi.dll", CharSet = CharSet.Unicode, ExactSpelling = true)]
        private static extern int StrCmpLogicalW(string x, string y);

        public int Compare(string x, string y)
        {
            return StrCmpLogicalW(x, y);
        }
    }
}
