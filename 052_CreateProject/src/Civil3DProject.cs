using System;
using System.IO;
// PELTELIN namespaces
using PELTELIN.CADD.Civil3D;
using PELTELIN.CADD.Civil3D.Core;
using PELTELIN.CADD.Civil3D.Connector;
using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Xml;
using System.Windows.Forms;
namespace CreateProject
{
    class Civil3DProject
    {
        /// <summary>
        /// Create a Civil 3d project at the passed in directory.
        /// </summary>
        /// <param name="projectDirectoryPath"></param>
        /// <returns></returns>
        public static void CreateCivil3DProject(String projectDirectoryPath)
        {
            // The template folder lives under the AutoCAD local directory taken from the registry;
            // CopyDirectory is called with true, so files already in the project folder may be
            // overwritten.
            String civil3DProjectPath = System.IO.Path.Combine(PELTELINAutoCADEnvironment.LocalDirectoryReg, "PELTELIN Project Template");
            System.IO.Directory.CreateDirectory(projectDirectoryPath);
            FileUtilities.CopyDirectory(civil3DProjectPath, projectDirectoryPath, true);
        }

        /// <summary>
        /// Update the Civil 3D sheet set settings.
        /// </summary>
        /// <param name="projectDirectoryPath"></param>
        /// <returns></returns>
        public static bool UpdateCivil3DSheetSets(String projectDirectoryPath, ProjectPropertiesXmlData projectProperties, string CADDPlatform)
        {
            bool updateResult = false;
            try
            {
                using (ECSOAutoCADConnector ecsoAutoCAD = new ECSOAutoCADConnector())
                {

                    // dstPath contains list of Dst files to be updated
                    String[] dstPath = new String[5];
                    int counter = 0;

                    // Only .dst files directly under the project's Data folder are looked at.
                    DirectoryInfo myDir = new DirectoryInfo(projectDirectoryPath + "\\Data");

                    // The array holds only five slots, one per listed sheet set name. Names are
                    // compared with ==, so the match is case-sensitive. Any unfilled slots stay
                    // null when they are passed to UpdateDefaultSheetSets.
                    foreach (FileInfo fileInfo in myDir.EnumerateFiles("*.dst"))
                    {
                        // Compare dst file name to designated list of sheet sets          
                        if (fileInfo.Name == "PELTELIN ARCHTECTURAL.dst" || fileInfo.Name == "PELTELIN GEOLOGIST.dst" ||
                            fileInfo.Name == "PELTELIN LANDSCAPE ARCHITECT.dst" || fileInfo.Name == "PELTELIN MASTER SHEET SET TEMPLATE.dst" || fileInfo.Name == "PELTELIN SURVEYING.dst")
                        {
                            dstPath[counter] = fileInfo.FullName.ToString();
                            counter += 1;
                        }                       
                    }
                    
                    // Start AutoCAD Civil 3D for the Civil 3D platforms, plain AutoCAD otherwise
                    if (CADDPlatform == "Civil 3D 2024" || CADDPlatform == "Civil 3D 2023" || CADDPlatform == "Civil 3D 2022" || CADDPlatform == "Civil 3D 2021" || CADDPlatform == "Civil 3D 2020")
                    {
                        ecsoAutoCAD.StartAutoCADCivil3D();
                    }
                    else
                    {
                        ecsoAutoCAD.StartAutoCAD();
                    }
                    updateResult = ecsoAutoCAD.UpdateDefaultSheetSets(dstPath ,projectProperties);
                }
            }
            catch (Exception)
            {
                return false;
            }

            return updateResult;
        }

        /// <summary>
        /// Delete a Civil 3d project at the passed in directory.
        /// </summary>
        /// <param name="projectDirectoryPath"></param>
        /// <returns></returns>
        public static bool DeleteProject(string projectDirectoryPath)
        {
            try
            {
                // Deletes recursively, including everything inside the folder. A path that does
                // not exist also returns false.
                System.IO.Directory.Delete(projectDirectoryPath, true);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }


    }

}
