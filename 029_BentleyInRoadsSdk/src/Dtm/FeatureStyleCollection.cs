/*
 * Enumerates and edits the style names of one feature through a single shared position:
 * GetEnumerator resets and returns the object itself, so a second walk restarts the first. Count
 * is cached by Reset, while Add, CurrentString, RemoveCurrent and Clear call the engine with the
 * feature handle and current Index.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Dtm
{
    /// <summary>
    /// The FeatureStyleCollection class is an enumerator for the collection of styles used in a feature.
    /// </summary>
    public partial class FeatureStyleCollection : IEnumerable,IEnumerator
    {
        int Index;
        int Count;
        unsafe private void* UnmanagedPointer;
        
        public virtual IEnumerator GetEnumerator()
        {
            this.Reset();
            return this;
        }
        public virtual unsafe void Reset()
        {
            Index=-1;
            Count=CsMcdSSSDK.scadSDK_ftrGetStyleCount(UnmanagedPointer);
        }
        /// <summary>
        /// Steps up to Count minus one; with Count 2 the index goes -1, 0, 1 and then MoveNext
        /// returns false.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public virtual bool MoveNext()
        {
            int nowIndex=Index;
            if(nowIndex<Count-1)
            {
                Index=nowIndex+1;
                return true;
            }
            return false;
        }
        /// <summary>
        /// Count is not refreshed here, so a style added mid-walk is not visited until Reset.
        /// </summary>
        public unsafe void Add(string name)
        {
            char* stringPass = (char*)Marshal.StringToHGlobalUni(name).ToPointer();
            int status=CsMcdSSSDK.scadSDK_ftrAddStyle(UnmanagedPointer,stringPass);
            Marshal.FreeHGlobal((IntPtr)stringPass);
            Error.CheckStandard(status);
        }
        public unsafe string CurrentString
        {
            set
            {
                char* stringPass = (char*)Marshal.StringToHGlobalUni(value).ToPointer();
                // Uses the current Index, which is -1 before the first MoveNext and after a Reset.
                int status=CsMcdSSSDK.scadSDK_ftrSetStyle(UnmanagedPointer,Index,stringPass);
                Marshal.FreeHGlobal((IntPtr)stringPass);
                Error.CheckStandard(status);
            }
        }
        public unsafe void RemoveCurrent()
        {
            int index=Index;
            Error.CheckStandard(CsMcdSSSDK.scadSDK_ftrRemoveStyles(UnmanagedPointer,index,1));
            // Restarts the walk at -1 and re-reads Count from the engine after the removal.
            Reset();
        }
        public unsafe void Clear()
        {
            // Reads the current count, so styles added since the last Reset are removed too.
            Error.CheckStandard(CsMcdSSSDK.scadSDK_ftrRemoveStyles(UnmanagedPointer,0,CsMcdSSSDK.scadSDK_ftrGetStyleCount(UnmanagedPointer)));
            Count=CsMcdSSSDK.scadSDK_ftrGetStyleCount(UnmanagedPointer);
        }
        internal unsafe FeatureStyleCollection(void* featureHandle)
        {
            this.UnmanagedPointer=featureHandle;
            this.Reset();
        }
    }
}
