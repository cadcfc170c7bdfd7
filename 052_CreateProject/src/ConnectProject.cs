/*
 * Sets up a workset for a new project and fills in its descriptive properties.
 * CreateConnectProject copies a template folder into the project directory, then copies two
 * template files in the worksets directory under the folder's last path segment.
 * UpdateConnectProperties later opens that .dgnws file, hidden, through the MicroStationDGN
 * automation objects and writes project data into each named property it finds. The two methods
 * share only worksetsDirectory. The second method finds the file only when the name it builds from
 * the financial number matches the folder name used by the first, so CreateConnectProject has to
 * run first.
 */
using System;
using System.IO;
// PELTELIN namespaces
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Xml;
using System.Windows.Forms;

namespace CreateProject
{
    class ConnectProject
    {


        /// <summary>
        /// This is read once, when the class is first used, and both methods build their file paths
        /// from it.
        /// </summary>
        private static string worksetsDirectory = PELTELINConnect2026Environment.WorksetsDirectoryReg;

        /// <summary>
        /// Create a MicroStation Connect workset at the passed in directory.
        /// </summary>
        /// <param name="projectDirectoryPath"></param>
        /// <returns></returns>
        public static void CreateConnectProject(String projectDirectoryPath)
        {
            String microstationProjectPath = PELTELINConnect2026Environment.WorksetsTemplateDirectory;
            System.IO.Directory.CreateDirectory(projectDirectoryPath);
            FileUtilities.CopyDirectory(microstationProjectPath, projectDirectoryPath, true);

            // The workset name is the text after the last backslash, so "C:\Projects\12345678901"
            // gives "12345678901". A path with no backslash gives -1 + 1 = 0, so the whole string
            // becomes the name.
            string worksetName = projectDirectoryPath.Substring(projectDirectoryPath.LastIndexOf("\\") + 1);
            // File.Copy without the overwrite flag throws IOException if the target already
            // exists, so creating the same workset twice fails after the folder copy has already
            // run.
            File.Copy(worksetsDirectory + @"\0_WORKSET_TEMPLATE.cfg", worksetsDirectory + worksetName + ".cfg");
            File.Copy(worksetsDirectory + @"\0_WORKSET_TEMPLATE.dgnws", worksetsDirectory + worksetName + ".dgnws");
        }

        /// <summary>
        /// Updates the project properties.
        /// </summary>
        /// <param name="projectProperties"></param>
        public static void UpdateConnectProperties(ProjectPropertiesXmlData projectProperties)
        {
            ProjectPropertiesXmlData.FinancialXmlData fin = projectProperties.FinancialIdentificationNumber;
            // The five fields are joined with no separator. Item "123456", segment "7", group "8",
            // type "9" and sequence "01" give "12345678901", the same eleven-character layout that
            // FM.CreateJsonString splits apart.
            string worksetName = fin.Item + fin.Segment + fin.PhaseGroup + fin.PhaseType + fin.Sequence;

            MicroStationDGN.ApplicationObjectConnector appObj = new MicroStationDGN.ApplicationObjectConnector();
            MicroStationDGN._Application app = appObj.Application;
            // The application stays hidden while properties are written; Quit at the end closes
            // it.
            app.Visible = false;

            MicroStationDGN.DesignFile file = app.OpenDesignFile(worksetsDirectory + worksetName + ".dgnws", false, MicroStationDGN.MsdV7Action.msdV7ActionAskUser);
            MicroStationDGN.PropertyHandler PropHand = app.CreatePropertyHandler(file);
            // Each value is written only when SelectByAccessString finds that property in the
            // file. Properties that are absent are skipped without any error.
            if (PropHand.SelectByAccessString("WorkSetDescription"))
            {
                PropHand.setValue(projectProperties.ProjectDescription);
            }
            if (PropHand.SelectByAccessString("FinancialProjectNumber"))
            {
                PropHand.setValue(worksetName);
            }
            if (PropHand.SelectByAccessString("District"))
            {
                PropHand.setValue(projectProperties.District);
            }
            if (PropHand.SelectByAccessString("ProjectManager"))
            {
                PropHand.setValue("Project manager name.");
            }
            if (PropHand.SelectByAccessString("ContractNumber"))
            {
                PropHand.setValue(projectProperties.ContractInformation.ContractNumber);
            }
            if (PropHand.SelectByAccessString("ContractDate"))
            {
                // ToShortDateString formats with the current culture, so the stored text depends
                // on the machine's regional settings.
                PropHand.setValue(projectProperties.ContractInformation.Date.ToShortDateString());

            }
            if (PropHand.SelectByAccessString("FirmName"))
            {
                PropHand.setValue(projectProperties.ContractInformation.FirmName);
            }
            if (PropHand.SelectByAccessString("VendorNumber"))
            {
                PropHand.setValue(projectProperties.ContractInformation.VendorNumber);
            }
            if (PropHand.SelectByAccessString("CountyNames"))
            {
                // Only the first location is used, for every county and section property, so
                // Locations must hold at least one entry.
                PropHand.setValue(projectProperties.Locations.Location[0].CountyName);
            }
            if (PropHand.SelectByAccessString("CountyNumbers"))
            {
                PropHand.setValue(projectProperties.Locations.Location[0].CountyCode);
            }
            if (PropHand.SelectByAccessString("Sections"))
            {
                // Section "01" and subsection "000" are stored as "01 - 000"; the mileposts below
                // are joined the same way.
                PropHand.setValue(projectProperties.Locations.Location[0].Section + " - " + projectProperties.Locations.Location[0].SubSection);
            }
            if (PropHand.SelectByAccessString("SectionDescriptions"))
            {
                PropHand.setValue(projectProperties.Locations.Location[0].SectionDescription);
            }
            if (PropHand.SelectByAccessString("MilePosts"))
            {
                PropHand.setValue(projectProperties.Locations.Location[0].BeginningMilepost + " - " + projectProperties.Locations.Location[0].EndingMilepost);
            }
            if (PropHand.SelectByAccessString("StateRoadNumbers"))
            {
                // Only the first state road is written, so StateRoads must hold at least one
                // entry.
                PropHand.setValue(projectProperties.StateRoads.StateRoad[0].StateRoadNumber);
            }
            if (PropHand.SelectByAccessString("EngineerOfRecord"))
            {
                PropHand.setValue("EngineerOfRecord");
            }
            if (PropHand.SelectByAccessString("EngineerOfRecordNumber"))
            {
                PropHand.setValue("EngineerOfRecordNumber");
            }


            //Quit
            app.Quit();
            // Clearing these references after Quit means this method holds nothing to the closed
            // application.
            app = null;
            appObj = null;
        }
    }
}
