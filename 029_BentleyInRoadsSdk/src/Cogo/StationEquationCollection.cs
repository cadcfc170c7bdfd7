/*
 * Manages station equations on a native horizontal alignment. Creating and deleting go through the
 * HorizontalAlignment pointer. Enumeration and UnmanagedPointer use the separate EquationBuffer
 * pointer.
 */
using System;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>
    /// Manager for station equations.
    /// </summary>
    public unsafe partial class StationEquationCollection : System.Collections.IEnumerable
    {
        #region private members
        private ALGalign* HorizontalAlignment;
        private ALGalign* EquationBuffer;
        #endregion

        #region Methods
        public void Create(string BackName, string AheadName, double station, double backValue, double aheadValue, double x, double y)
        {
            IntPtr aheadItem = Marshal.StringToHGlobalUni(AheadName);
            IntPtr backItem = Marshal.StringToHGlobalUni(BackName);
            // The back name is passed before the ahead name, following the parameter order rather
            // than the order in which the buffers were allocated.
            Error.CheckStandard(Module1.scadSDK_cogoInsertStationEquation((char*)backItem.ToPointer(), (char*)aheadItem.ToPointer(), station, backValue, aheadValue, x, y, HorizontalAlignment));
            Marshal.FreeHGlobal(aheadItem);
            Marshal.FreeHGlobal(backItem);
        }

        public void DeleteAll()
        {
            // This works on HorizontalAlignment, so it acts on the same alignment that Create
            // writes to.
            Error.CheckStandard(Module1.scadSDK_cogoDeleteStationEquationsAll(HorizontalAlignment));
        }
        #endregion

        #region IEnumerable
        public virtual System.Collections.IEnumerator GetEnumerator()
        {
            // Each call returns a new AlignmentEnumerator over EquationBuffer, not over
            // HorizontalAlignment.
            return new AlignmentEnumerator(EquationBuffer);
        }
        #endregion

        // Exposing internals.
        internal ALGalign* UnmanagedPointer
        {
            get { return EquationBuffer; }
        }

        internal ALGalign* UnmanagedHorizontalPointer
        {
            get { return HorizontalAlignment; }
        }
    }
}
