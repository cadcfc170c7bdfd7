/*
 * Declares a contract, identified by a fixed GUID, that creates a sheet set and returns it as a
 * COM AcSmSheetSet object.
 */
namespace PELTELIN.CADD.Civil3D
{
    using System;
    using System.Runtime.InteropServices;

    using ACSMCOMPONENTS24Lib;

    [Guid("5710915E-9571-4B1C-9730-C530FAEB85B8")]
    public interface ISheetSetDataWriter
    {
        /// <summary>
        /// The inputs are the target directory, file name, display name and description, plus a
        /// layout file name and layout name.
        /// </summary>
        AcSmSheetSet CreateNewSheetSet(string sheetSetDirectoryPath
                                       , string sheetSetFileName
                                       , string sheetSetName
                                       , string sheetSetDesc
                                       , string layoutFileName
                                       , string layoutName);
    }
}
