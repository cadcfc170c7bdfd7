using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Windows.Media.Animation;
using System.Windows.Controls;
using System.Windows.Forms;

using Microsoft.Win32;
using System.Xml.Serialization;

namespace Common.Forms
{
    /// <summary>
    /// Public class NaturaStringComparer
    /// Compares two strings and returns
    /// when called by NaturalStringComparer.Compare( string x, string y )
    /// -1 x less than y
    ///  0  x equally to y
    ///  1  x greater than y

    /// </summary>
    public class NaturalStringComparer : IComparer<string>
    {
        [DllImport("shlwapi.dll", CharSet = CharSet.Unicode, ExactSpelling = true)]
        private static extern int StrCmpLogicalW(string x, string y);

        /// <summary>
        /// Numbers inside strings are compared by value, so "Item2" sorts before "Item10". Results
        /// can differ between Windows versions.
        /// </summary>
        public int Compare(string x, string y)
        {
            return StrCmpLogicalW(x, y);
        }
    }
}
