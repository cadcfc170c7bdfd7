using System;
using System.Collections.Generic;
using System.Collections;
using System.Runtime.InteropServices;
using Bentley.InRoads.Sdk.Common;

namespace Bentley.InRoads.Sdk.Cogo
{
    /// <summary>
    /// The Point buffer is used to retrieve a large number of Cogo Points.
    /// </summary>
    public partial class CogoPointBuffer : IEnumerable
    {
        unsafe private ALGalign* Alignment;
        unsafe private ALGproject* ProjectPointer;

        /// <summary>Delete a COGO point stored in the project by its name.</summary>
        /// <param name="name">A Cogo point name to compare for deletion with COGO Points stored in the project.</param>
        /// <param name="projectName">(string) Is the database name of the project containing the Cogo point file.  Each project has one unique Cogo point file associated with it. </param>
        /// <remarks>Comparisons of the string value will be 'not case sensitive'.</remarks>
        public unsafe void DeletePointByName( string name, string projectName )
        {
            // Both strings go to unmanaged memory and are freed before the status check, so a
            // failing status still releases them.
            char* stringPass = (char*)Marshal.StringToHGlobalUni(name).ToPointer();
            char* projectPassed = (char*)Marshal.StringToHGlobalUni(projectName).ToPointer();
            int status=CsMcdSSSDK.scadSDK_cogoDeleteCogoPointByName(
                stringPass,projectPassed);
            Marshal.FreeHGlobal((IntPtr)stringPass);
            Marshal.FreeHGlobal((IntPtr)projectPassed);
            // Name match is case-insensitive per the summary above.
            Error.CheckStandard(status);
        }

        public virtual unsafe IEnumerator GetEnumerator()
        {
            // Walks the elements of the buffer's alignment pointer.
            return new AlignmentEnumerator(Alignment);
        }

        internal unsafe ALGproject* UnmanagedProjectPointer {get{return ProjectPointer;}}
    }
}
