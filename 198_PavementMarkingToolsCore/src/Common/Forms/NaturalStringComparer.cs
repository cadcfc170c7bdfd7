using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Common.Forms;

/// <summary>
/// Windows Explorer-like string comparer that compares two strings x and y on 
/// Natural value of the string.
/// </summary>
public class NaturalStringComparer : IComparer<string> {
    /// <summary>
    /// Calls the Windows shell's logical compare, so digit runs compare by value: "Item2" sorts
    /// before "Item10". Windows only.
    /// </summary>
    [DllImport("shlwapi.dll", CharSet = CharSet.Unicode, ExactSpelling = true)]
    private static extern int StrCmpLogicalW(string x, string y);

    public int Compare(string x, string y) {
        return StrCmpLogicalW(x, y);
    }
}
