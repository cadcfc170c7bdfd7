/*
 * Declares a contract with a fixed GUID that builds an ECSO_ProjectData object from a project root
 * path string.
 */
using PELTELIN.CADD.Civil3D.Core;
namespace PELTELIN.CADD.Civil3D
{
    using System;
    using System.Runtime.InteropServices;
    

    [Guid("B2154B09-82B1-425E-9D1D-72DFF6D7989E")]
    public interface ISheetSetDataExtractor
    {
        ECSO_ProjectData ExtractProjectDataFromAutoCAD(string projectRoot);
    }
}
