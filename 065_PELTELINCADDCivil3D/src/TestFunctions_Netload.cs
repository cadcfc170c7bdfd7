using PELTELIN.CADD.Civil3D.Core;
using System;

using System.IO;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Colors;

using PELTELIN.CADD.Common;
using PELTELIN.CADD.Common.Xml;

namespace PELTELIN.CADD.Civil3D
{
	public class TestFunctions_Netload
	{
		/// <summary>
		/// Test command with a hard-coded template path; it does nothing when that file does not
		/// exist.
		/// </summary>
		[CommandMethod("UpdateMasterDST")]
		static public void UpdateSheetSetMasterTemplate()
		{
			String sheetSetFilePath = @"C:\e\AutoCAD Projects\99999999999\data\PELTELIN MASTER SHEET SET TEMPLATE.dst";

			String sheetSetFolderPath = Path.GetDirectoryName(sheetSetFilePath);
			String sheetSetFileName = Path.GetFileName(sheetSetFilePath);
			String sheetSetFileNameOnly = Path.GetFileNameWithoutExtension(sheetSetFilePath);

			// First make sure the file exists
			if (File.Exists(sheetSetFilePath))
			{
				// These freshly created database and sheet set objects are replaced by the ones
				// obtained from OpenDatabase.
				ACSMCOMPONENTS24Lib.AcSmSheetSetMgr acSmSheetSetManager = new ACSMCOMPONENTS24Lib.AcSmSheetSetMgr();
				ACSMCOMPONENTS24Lib.AcSmDatabase acSmDatabase = new ACSMCOMPONENTS24Lib.AcSmDatabase();
				ACSMCOMPONENTS24Lib.AcSmSheetSet acSmSheetSet = new ACSMCOMPONENTS24Lib.AcSmSheetSet();
				try
				{
					// The database path is the parent of the sheet set folder
					String acSmDatabasePath = sheetSetFolderPath.Substring(0, sheetSetFolderPath.LastIndexOf("\\"));

					acSmDatabase = acSmSheetSetManager.OpenDatabase(sheetSetFilePath, false);
					acSmSheetSet = acSmDatabase.GetSheetSet();

					// The database must be locked before any Set call; the catch block always
					// unlocks it and closes it.
					AutoCADDatabaseUtilities.LockDatabase(acSmDatabase);

					// Retrieve the project properties
					ProjectPropertiesXmlData projectPropertiesFileData = new ProjectPropertiesXmlData();

					// Set the DST name and description
					acSmDatabase.SetName(sheetSetFileNameOnly);
					acSmDatabase.SetDesc(projectPropertiesFileData.ProjectDescription);

					acSmSheetSet.SetName(sheetSetFileNameOnly);
					acSmSheetSet.SetDesc(projectPropertiesFileData.ProjectDescription);


					// The new-sheet location points at the Data folder under the parent
					// folder, and is set to the same folder again after the loop.
					String newDrawingLocation = acSmDatabasePath + @"\Data";
					ACSMCOMPONENTS24Lib.IAcSmFileReference newSheetLocationFileReference1 = (ACSMCOMPONENTS24Lib.IAcSmFileReference)acSmDatabase.GetSheetSet().GetNewSheetLocation();
					newSheetLocationFileReference1.SetFileName(newDrawingLocation);
					acSmDatabase.GetSheetSet().SetNewSheetLocation(newSheetLocationFileReference1);

					// Update the custom properties
					ACSMCOMPONENTS24Lib.IAcSmEnumProperty customSheetPropertyEnumerator = (ACSMCOMPONENTS24Lib.IAcSmEnumProperty)acSmSheetSet.GetCustomPropertyBag().GetPropertyEnumerator();
					string customSheetPropertyName = "";
					ACSMCOMPONENTS24Lib.AcSmCustomPropertyValue namedProperty = null;
					// Next returns a null property when the enumeration is done, which ends the
					// loop.
					customSheetPropertyEnumerator.Next(out customSheetPropertyName, out namedProperty);
					int countyCount = projectPropertiesFileData.Locations.Location.Count; // County Number
					while (namedProperty != null)
					{
						// Check to see if this is a Sheet Set custom property
						if (namedProperty.GetFlags() == ACSMCOMPONENTS24Lib.PropertyFlags.CUSTOM_SHEET_PROP)
						{
							switch (customSheetPropertyName)
							{
								case "FPID1":
									//Set the FPID to the Sheet Set FPID
									namedProperty.SetValue(projectPropertiesFileData.GetFinancialIdentificationNumber());
									break;
								case "CountyNumber1":
									// Each county slot is written only if that many locations
									// exist; otherwise the template keeps its existing value. A
									// fourth or later location is never written.
									if (countyCount < 1) break; // county slot is empty
									namedProperty.SetValue(projectPropertiesFileData.Locations.Location[0].CountyCode);
									break;
								case "CountyNumber2":
									if (countyCount < 2) break; // county slot is empty
									namedProperty.SetValue(projectPropertiesFileData.Locations.Location[1].CountyCode);
									break;
								case "CountyNumber3":
									if (countyCount < 3) break; // county slot is empty
									namedProperty.SetValue(projectPropertiesFileData.Locations.Location[2].CountyCode);
									break;
								case "County1":
									if (countyCount < 1) break; // county slot is empty
									namedProperty.SetValue(projectPropertiesFileData.Locations.Location[0].CountyName);
									break;
								case "County2":
									if (countyCount < 2) break; // county slot is empty
									namedProperty.SetValue(projectPropertiesFileData.Locations.Location[1].CountyName);
									break;
								case "County3":
									if (countyCount < 3) break; // county slot is empty
									namedProperty.SetValue(projectPropertiesFileData.Locations.Location[2].CountyName);
									break;
								case "PELTELINProjectManager":
									namedProperty.SetValue(projectPropertiesFileData.ProjectManager);
									break;
								case "ProjectDescription":
									namedProperty.SetValue(projectPropertiesFileData.ProjectDescription);
									break;
								case "RoadNumber":
									//get the state road numbers
									String stateRoadNumber = "";
									// Road numbers are joined as "A, B". With no state roads the
									// trailing-separator trim leaves an empty string.
									foreach (ProjectPropertiesXmlData.StateRoadXmlData stateRoadData in projectPropertiesFileData.StateRoads.StateRoad)
									{
										stateRoadNumber += stateRoadData.StateRoadNumber + ", ";
									}
									stateRoadNumber = stateRoadNumber.TrimEnd(',', ' ');
									namedProperty.SetValue(stateRoadNumber);

									break;
							}
						}
						customSheetPropertyEnumerator.Next(out customSheetPropertyName, out namedProperty);
					}
					// Sets the new-sheet location to the Data folder set earlier.
					ACSMCOMPONENTS24Lib.IAcSmFileReference newSheetLocationFileReference = (ACSMCOMPONENTS24Lib.IAcSmFileReference)acSmSheetSet.GetNewSheetLocation();
					newSheetLocationFileReference.SetFileName(newDrawingLocation);
					acSmSheetSet.SetNewSheetLocation(newSheetLocationFileReference);

					acSmSheetSet.SetPromptForDwt(false);

					AutoCADDatabaseUtilities.UnlockDatabase(acSmDatabase);

					acSmSheetSetManager.Close(acSmDatabase);
				}
				catch (System.Exception ex)
				{
					// The error is swallowed. The command reports nothing and the database is
					// still unlocked and closed.
					String errMsg = ex.Message;
					AutoCADDatabaseUtilities.UnlockDatabase(acSmDatabase);
					acSmSheetSetManager.Close(acSmDatabase);
				}
			}
		} // UpdateSheetSetMasterTemplate
	}
}
