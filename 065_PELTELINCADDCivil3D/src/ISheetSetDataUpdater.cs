/*
 * Declares a contract for writing project property XML data into sheet set files, and for saving
 * sheet subset and sheet data changes held in an ECSO_ProjectData.
 */
using PELTELIN.CADD.Civil3D.Core;
namespace PELTELIN.CADD.Civil3D
{
    using System;
    using System.Runtime.InteropServices;
    using PELTELIN.CADD.Common.Xml;
    

    [Guid("EB49B305-4B9F-48C1-B379-C4EDC8B3F2AF")]
    public interface ISheetSetDataUpdater
    {
        bool UpdateSheetSetMasterTemplate(string sheetSetFileName, ProjectPropertiesXmlData projectPropertiesXmlData);

        /// <summary>
        /// Handles several sheet set files in one call, whereas the method above handles a single
        /// file.
        /// </summary>
        bool UpdateDefaultSheetSets(string[] sheetSetFileNames, ProjectPropertiesXmlData projectPropertiesXmlData);

        void SaveSheetSubsetChanges(ECSO_ProjectData projectData);

        void SaveSheetDataChanges(ECSO_ProjectData projectData);
    }
}
