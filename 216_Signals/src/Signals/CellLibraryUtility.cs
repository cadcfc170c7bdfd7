/*
 * Reports whether any entry of a CellLibraryCollection, built with the given file-format and type
 * options, has a Name equal to cellName. The comparison is case-sensitive and ordinal, and the
 * first match returns true.
 */
using Bentley.MstnPlatformNET;



using System;



namespace Signals;

public class CellLibraryUtility
{

    public static bool CellDefinedInLibary(string cellName)

    {

        var options = CellLibraryOptions.FileFormat | CellLibraryOptions.Type2 | CellLibraryOptions.FileFormatV8;

        var cellLibraryCollection = new CellLibraryCollection(options);

        foreach (var library in cellLibraryCollection)

        {

            if (string.Equals(cellName, library.Name))

                return true;

        }



        return false;
    }

}
