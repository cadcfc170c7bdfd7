/*
 * Edits sheet set files through the sheet set COM components, and is itself exposed to COM as a
 * serviced component. Two methods copy project-wide values from project XML data into a sheet
 * set's custom sheet properties and point new sheets at a sibling Data folder. The other two walk
 * the project's sheet set list: one moves sheets between subsets, the other writes edited sheet
 * fields and custom properties back to matching sheets. Every path opens a database, locks it,
 * edits it, then unlocks and closes it. Sheets are found by their Original* names, which MoveSheet
 * brings up to date after a move so that later matching still succeeds.
 */
using PELTELIN.CADD.Civil3D.Core;
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.EnterpriseServices;

using System.IO;
using PELTELIN.CADD.Common.Xml;
using Autodesk.AutoCAD.DatabaseServices;

namespace PELTELIN.CADD.Civil3D 
{
	/// <summary>
	/// ClassInterfaceType.None means COM clients get no generated class interface and reach the
	/// object only through ISheetSetDataUpdater, while the Guid and ProgId fix the identity it is
	/// registered and created under.
	/// </summary>
	[Guid("B428514D-2331-4494-87A9-630C938F836A"), ProgId("PELTELIN.CADD.Civil3D.SheetSetDataUpdater")]
	[ClassInterface(ClassInterfaceType.None)]
	public class SheetSetDataUpdater : ServicedComponent, ISheetSetDataUpdater
	{
		/// <summary>
		/// A single writer per component instance, shared by the save methods and their helpers for
		/// every progress line they print.
		/// </summary>
		private DocumentEditorManager documentEditorManager = new DocumentEditorManager();

		/// <summary>
		/// Updates one sheet set file. It returns false when the file does not exist or when any
		/// step inside the try throws, and true once the file has been edited and closed.
		/// Properties not named in the switch, and properties whose flags are not exactly
		/// CUSTOM_SHEET_PROP, keep their current values.
		/// </summary>
		public bool UpdateSheetSetMasterTemplate(string sheetSetFileName, ProjectPropertiesXmlData projectPropertiesXmlData)
		{
			string directory = Path.GetDirectoryName(sheetSetFileName);
			string filename = Path.GetFileName(sheetSetFileName);
			string basename = Path.GetFileNameWithoutExtension(sheetSetFileName);

			if (File.Exists(sheetSetFileName))
			{
				// Only the manager is used as created here; OpenDatabase and GetSheetSet replace
				// the database and sheet set objects. The catch block closes whatever the database
				// variable holds at the moment of failure.
				ACSMCOMPONENTS24Lib.AcSmSheetSetMgr acSysheetSetMgr = new ACSMCOMPONENTS24Lib.AcSmSheetSetMgr();
				ACSMCOMPONENTS24Lib.AcSmDatabase acSysheetSetDatabase = new ACSMCOMPONENTS24Lib.AcSmDatabase();
				ACSMCOMPONENTS24Lib.AcSmSheetSet acSysheetset = new ACSMCOMPONENTS24Lib.AcSmSheetSet();

				try
				{
					// The Data folder is a sibling of the folder holding the file:
					// C:\Proj\Sheets\Plans.dst gives directory C:\Proj\Sheets, parent C:\Proj and
					// data C:\Proj\Data. A directory with no backslash makes LastIndexOf return
					// -1, Substring throws, and the catch returns false.
					string parentDirectory = directory.Substring(0, directory.LastIndexOf("\\"));

					acSysheetSetDatabase = acSysheetSetMgr.OpenDatabase(sheetSetFileName, false);
					acSysheetset = acSysheetSetDatabase.GetSheetSet();

					// The lock is taken before any Set call, so every edit below happens while it
					// is held. Both the success path and the catch path release it before closing.
					AutoCADDatabaseUtilities.LockDatabase(acSysheetSetDatabase);

					string data = parentDirectory + "\\Data";
					ACSMCOMPONENTS24Lib.IAcSmFileReference fileReference = acSysheetSetDatabase.GetSheetSet().GetNewSheetLocation();
					fileReference.SetFileName(data);

					acSysheetSetDatabase.GetSheetSet().SetNewSheetLocation(fileReference);

					// The enumerator works by pulling. Each Next fills name and value through out
					// parameters, and the loop ends when value comes back null. The call before
					// the loop primes the first pair, and the call at the bottom of the loop
					// advances to the next.
					ACSMCOMPONENTS24Lib.IAcSmEnumProperty propertyEnumerator = acSysheetset.GetCustomPropertyBag().GetPropertyEnumerator();
						
					string name = "";
					ACSMCOMPONENTS24Lib.AcSmCustomPropertyValue value = null;
					propertyEnumerator.Next(out name, out value);
					// The count is read once. CountyN and CountyNumberN are written only when an
					// N-th location exists. For example, with two locations County3 and
					// CountyNumber3 keep their old values instead of failing on index 2.
					int locationCount = projectPropertiesXmlData.Locations.Location.Count;

					while (value != null)
					{
						// This is an equality test, not a bit test, so a property carrying this
						// flag together with any other flag is skipped.
						if (value.GetFlags() == ACSMCOMPONENTS24Lib.PropertyFlags.CUSTOM_SHEET_PROP)
						{
							// Case labels compare exactly and with case. A property named "fpid1"
							// or "Roadnumber" falls through untouched.
							switch (name)
							{
								case "FPID1":
									value.SetValue(projectPropertiesXmlData.GetFinancialIdentificationNumber());
									break;
								case "CountyNumber1":
									if (locationCount >= 1)
									{
										value.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyCode);
									}
									break;
								case "CountyNumber2":
									if (locationCount >= 2)
									{
										value.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyCode);
									}
									break;
								case "CountyNumber3":
									if (locationCount >= 3)
									{
										value.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyCode);
									}
									break;
								case "County1":
									if (locationCount >= 1)
									{
										value.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyName);
									}
									break;
								case "County2":
									if (locationCount >= 2)
									{
										value.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyName);
									}
									break;
								case "County3":
									if (locationCount >= 3)
									{
										value.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyName);
									}
									break;
								case "PELTELINProjectManager":
									value.SetValue(projectPropertiesXmlData.ProjectManager);
									break;
								case "ProjectDescription":
									value.SetValue(projectPropertiesXmlData.ProjectDescription);
									break;
								case "RoadNumber":
									// The road numbers are joined with ", " and the trailing
									// separator is trimmed. Roads 9 and 60 give "9, 60, ", which
									// becomes "9, 60". With no roads the value becomes "". TrimEnd
									// would also strip commas or spaces that end the last number
									// itself.
									string stateRoadNumberString = "";
									foreach (ProjectPropertiesXmlData.StateRoadXmlData staterouteXmlData in projectPropertiesXmlData.StateRoads.StateRoad)
									{
										stateRoadNumberString += staterouteXmlData.StateRoadNumber + ", ";
									}
									value.SetValue(stateRoadNumberString.TrimEnd(new char[] { ',', ' ' } ));
									break;
							}
						}

						propertyEnumerator.Next(out name, out value);
					}

					// This runs after the Data folder was set above and keeps the new sheet
					// location pointing at the Data folder.
					ACSMCOMPONENTS24Lib.IAcSmFileReference sheetSetFileReference = acSysheetset.GetNewSheetLocation();
					sheetSetFileReference.SetFileName(data);
					acSysheetset.SetNewSheetLocation(sheetSetFileReference);						 
					acSysheetset.SetPromptForDwt(false);

					AutoCADDatabaseUtilities.UnlockDatabase(acSysheetSetDatabase);
					// Close comes after the unlock. The catch block repeats the same pair so that
					// a failed update ends with the database closed as well.
					acSysheetSetMgr.Close(acSysheetSetDatabase);
				}
				
				catch (Exception ex)
				{
					string err = ex.Message;
					// The failure path mirrors the success path's unlock and close, then reports
					// false to the caller.
					AutoCADDatabaseUtilities.UnlockDatabase(acSysheetSetDatabase);                            
					acSysheetSetMgr.Close(acSysheetSetDatabase);					
					return false;
				}
			}
			else
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Runs the single-file steps for each name in order, each with its own manager. It stops
		/// at the first missing or failing file and returns false, so earlier files stay updated
		/// and later ones are not touched. An empty array returns true.
		/// </summary>
		public bool UpdateDefaultSheetSets(string[] sheetSetFileNames, ProjectPropertiesXmlData projectPropertiesXmlData)
		{
			foreach (string sheetSetFileName in sheetSetFileNames)
			{
				string directory = Path.GetDirectoryName(sheetSetFileName);
				string filename = Path.GetFileName(sheetSetFileName);
				string basename = Path.GetFileNameWithoutExtension(sheetSetFileName);

				if (File.Exists(sheetSetFileName))
				{
					ACSMCOMPONENTS24Lib.AcSmSheetSetMgr acSysheetSetMgr = new ACSMCOMPONENTS24Lib.AcSmSheetSetMgr();
					ACSMCOMPONENTS24Lib.AcSmDatabase acSysheetSetDatabase = new ACSMCOMPONENTS24Lib.AcSmDatabase();
					ACSMCOMPONENTS24Lib.AcSmSheetSet acSysheetset = new ACSMCOMPONENTS24Lib.AcSmSheetSet();

					try
					{
						// The same parent-folder rule applies here: C:\Proj\Sheets\Plans.dst leads
						// to C:\Proj\Data.
						string parentDirectory = directory.Substring(0, directory.LastIndexOf("\\"));

						acSysheetSetDatabase = acSysheetSetMgr.OpenDatabase(sheetSetFileName, false);
						acSysheetset = acSysheetSetDatabase.GetSheetSet();

						// The lock must be held before the new sheet location and the properties
						// are set below. Both exit paths release it.
						AutoCADDatabaseUtilities.LockDatabase(acSysheetSetDatabase);

						string data = parentDirectory + "\\Data";
						ACSMCOMPONENTS24Lib.IAcSmFileReference fileReference = acSysheetSetDatabase.GetSheetSet().GetNewSheetLocation();
						fileReference.SetFileName(data);

						acSysheetSetDatabase.GetSheetSet().SetNewSheetLocation(fileReference);

						ACSMCOMPONENTS24Lib.IAcSmEnumProperty propertyEnumerator = acSysheetset.GetCustomPropertyBag().GetPropertyEnumerator();
						
						string name = "";
						ACSMCOMPONENTS24Lib.AcSmCustomPropertyValue value = null;
						propertyEnumerator.Next(out name, out value);
						// Fewer locations than a County property's index leaves that property
						// unchanged, as in the single-file method.
						int locationCount = projectPropertiesXmlData.Locations.Location.Count;

						while (value != null)
						{
							if (value.GetFlags() == ACSMCOMPONENTS24Lib.PropertyFlags.CUSTOM_SHEET_PROP)
							{
								switch (name)
								{
									case "FPID1":
										value.SetValue(projectPropertiesXmlData.GetFinancialIdentificationNumber());
										break;
									case "CountyNumber1":
										if (locationCount >= 1)
										{
											value.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyCode);
										}
										break;
									case "CountyNumber2":
										if (locationCount >= 2)
										{
											value.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyCode);
										}
										break;
									case "CountyNumber3":
										if (locationCount >= 3)
										{
											value.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyCode);
										}
										break;
									case "County1":
										if (locationCount >= 1)
										{
											value.SetValue(projectPropertiesXmlData.Locations.Location[0].CountyName);
										}
										break;
									case "County2":
										if (locationCount >= 2)
										{
											value.SetValue(projectPropertiesXmlData.Locations.Location[1].CountyName);
										}
										break;
									case "County3":
										if (locationCount >= 3)
										{
											value.SetValue(projectPropertiesXmlData.Locations.Location[2].CountyName);
										}
										break;
									case "PELTELINProjectManager":
										value.SetValue(projectPropertiesXmlData.ProjectManager);
										break;
									case "ProjectDescription":
										value.SetValue(projectPropertiesXmlData.ProjectDescription);
										break;
									case "RoadNumber":
										string stateRoadNumberString = "";
										foreach (ProjectPropertiesXmlData.StateRoadXmlData staterouteXmlData in projectPropertiesXmlData.StateRoads.StateRoad)
										{
											stateRoadNumberString += staterouteXmlData.StateRoadNumber + ", ";
										}
										// Same trim as before: "9, 60, " becomes "9, 60", and no
										// roads gives "".
										stateRoadNumberString = stateRoadNumberString.TrimEnd(new char[] { ',', ' ' } );
										value.SetValue(stateRoadNumberString);
										break;
								}
							}

							propertyEnumerator.Next(out name, out value);
						}

						// The new sheet location is pointed at the Data folder again after the
						// property pass, and the template prompt is then turned off, before the
						// file is unlocked and closed.
						ACSMCOMPONENTS24Lib.IAcSmFileReference sheetSetFileReference = acSysheetset.GetNewSheetLocation();
						sheetSetFileReference.SetFileName(data);
						acSysheetset.SetNewSheetLocation(sheetSetFileReference);						 
						acSysheetset.SetPromptForDwt(false);

						AutoCADDatabaseUtilities.UnlockDatabase(acSysheetSetDatabase);
						acSysheetSetMgr.Close(acSysheetSetDatabase);
					}
				
					catch (Exception ex)
					{
						string err = ex.Message;
						AutoCADDatabaseUtilities.UnlockDatabase(acSysheetSetDatabase);                            
						acSysheetSetMgr.Close(acSysheetSetDatabase);					
						return false;
					}
				}
				else
				{
					// A missing file ends the whole batch here, so the remaining names are never
					// opened.
					return false;
				}
			}
			return true;
		}

		#region SaveSheetSubsetChanges Method

		/// <summary>
		/// Opens each sheet set in the project, moves the sheets whose subset was changed, then
		/// closes the file. Unlike the update methods above, there is no try/catch; an exception
		/// still unlocks and closes the database, then stops the loop.
		/// </summary>
		public void SaveSheetSubsetChanges(ECSO_ProjectData projectData)
		{
			documentEditorManager.WriteToDocumentEditorWindow("SaveSheetSubsetChanges()", false);

			// Create new instance of SheetSet Manager (Civil3D)
			ACSMCOMPONENTS24Lib.AcSmSheetSetMgr acSysheetSetMgr = new ACSMCOMPONENTS24Lib.AcSmSheetSetMgr();

			// Create new instance of SheetSet Database (Civil3D)
			ACSMCOMPONENTS24Lib.AcSmDatabase acSysheetSetDatabase = new ACSMCOMPONENTS24Lib.AcSmDatabase();

			// Create new instance of SheetSet (Civil3D)
			ACSMCOMPONENTS24Lib.AcSmSheetSet acSysheetset = new ACSMCOMPONENTS24Lib.AcSmSheetSet();

			// For all sheetsets in the SheetSetDataList
			foreach (ECSO_SheetSetData sheetSetData in projectData.SheetSetDataList)
			{
				// Open the sheetset and retrieve the SheetSet from it.
				acSysheetSetDatabase = acSysheetSetMgr.OpenDatabase(sheetSetData.DirectoryPath, false);
				// OpenDatabase runs before the try, so only failures after it reach the finally
				// block. One manager instance serves every sheet set in the list.
				acSysheetset = acSysheetSetDatabase.GetSheetSet();

				try
				{
					// Lock the database while it is being updated.
					AutoCADDatabaseUtilities.LockDatabase(acSysheetSetDatabase);

					// Move the sheets whose subset has changed.
					ProcessSubsetSheetChanges(acSysheetset, sheetSetData);
				}
				finally
				{
					// Unlock the database once it has been updated.
					AutoCADDatabaseUtilities.UnlockDatabase(acSysheetSetDatabase);

					// Close and save the sheetset file.
					acSysheetSetMgr.Close(acSysheetSetDatabase);
				}
			} // foreach (ECSO_SheetSetData sheetSetData in projectData.SheetSetDataList)
		}


		/// <summary>
		/// Checks sheets listed directly under the sheet set first, then the sheets under each
		/// subset. A sheet is moved when ComponentName differs from OriginalComponentName under
		/// ordinal, case-sensitive comparison. Because MoveSheet then sets the two names equal,
		/// running this again moves nothing.
		/// </summary>
		private void ProcessSubsetSheetChanges(ACSMCOMPONENTS24Lib.AcSmSheetSet sheetSet, ECSO_SheetSetData sheetSetData)
		{
			// Check for Sheets that are located in a different Subset... (or no subset)
			foreach (ECSO_SheetData sheetData in sheetSetData.SheetDataList)
			{
				if(sheetData.ComponentName != sheetData.OriginalComponentName)
				{
					MoveSheet(sheetSet, sheetData);
				}
			}

			foreach (ECSO_SubSetData subSetData in sheetSetData.SubSetDataList)
			{
				foreach (ECSO_SheetData sheetData in subSetData.SheetDataList)
				{
					if(sheetData.ComponentName != sheetData.OriginalComponentName)
					{
						MoveSheet(sheetSet, sheetData);
					}
				}
			}
		}


		/// <summary>
		/// All three lookups happen before anything is removed, so they search the sheet set as it
		/// was. The sheet is looked for only inside the subset named by OriginalComponentName,
		/// using OriginalSheetName.
		/// </summary>
		private void MoveSheet(ACSMCOMPONENTS24Lib.AcSmSheetSet sheetSet, ECSO_SheetData sheetData)
		{
			documentEditorManager.WriteToDocumentEditorWindow("MoveSheet()", false);
			documentEditorManager.WriteToDocumentEditorWindow("Subset Change Found!\n", false);
			documentEditorManager.WriteToDocumentEditorWindow("sheetData.OriginalSheetName = " + sheetData.OriginalSheetName, false);
			documentEditorManager.WriteToDocumentEditorWindow("sheetData.OriginalComponentName = " + sheetData.OriginalComponentName, false);
			documentEditorManager.WriteToDocumentEditorWindow("sheetData.ComponentName = " + sheetData.ComponentName, false);
			documentEditorManager.WriteToDocumentEditorWindow(" ", false);

			// Find the AutoCAD subset
			ACSMCOMPONENTS24Lib.AcSmSubset sourceSubSet = FindAutoCADSubset(sheetSet, sheetData.OriginalComponentName);

			// Find the AutoCAD sheet
			ACSMCOMPONENTS24Lib.AcSmSheet sheet = FindAutoCADSheet(sourceSubSet, sheetData.OriginalSheetName);

			// Find the destination Subset before anything is changed.
			ACSMCOMPONENTS24Lib.AcSmSubset destinationSubSet = FindAutoCADSubset(sheetSet, sheetData.ComponentName);

			documentEditorManager.WriteToDocumentEditorWindow("Inserting Sheet \"" + sheet.GetName() + "\" into Subset \"" + destinationSubSet.GetName() + "\".", false);

			// Remove the sheet from its current Subset.
			documentEditorManager.WriteToDocumentEditorWindow("Removing Sheet \"" + sheet.GetName() + "\" from Subset \"" + sourceSubSet.GetName() + "\".", false);
			documentEditorManager.WriteToDocumentEditorWindow(" ", false);

			// The sheet is removed before it is inserted, so it is never listed in both subsets at
			// once.
			sourceSubSet.RemoveSheet(sheet);
	  
			// Insert the sheet in its new Subset.
			documentEditorManager.WriteToDocumentEditorWindow(" ", false);

			// The second argument is the first component the destination's enumerator returns, so
			// the sheet is placed relative to the head of that subset. For an empty subset that
			// argument is null.
			destinationSubSet.InsertComponent(sheet, destinationSubSet.GetSheetEnumerator().Next());

			// Update the sheetData to reflect this change.
			sheetData.OriginalComponentName = sheetData.ComponentName;
		}


		/// <summary>
		/// Scans only the sheet set's top-level components, matches names exactly and with case,
		/// and returns the first subset that matches. Subsets nested inside other subsets are not
		/// searched, and null comes back when nothing matches.
		/// </summary>
		private ACSMCOMPONENTS24Lib.AcSmSubset FindAutoCADSubset(ACSMCOMPONENTS24Lib.AcSmSheetSet sheetSet, string subSetName)
		{
			documentEditorManager.WriteToDocumentEditorWindow("FindAutoCADSubset()", false);
			documentEditorManager.WriteToDocumentEditorWindow("   SheetSet Name = " + sheetSet.GetName(), false);
			documentEditorManager.WriteToDocumentEditorWindow("   SubSet Name = " + subSetName, false);
			documentEditorManager.WriteToDocumentEditorWindow(" ", false);

			ACSMCOMPONENTS24Lib.IAcSmEnumComponent acSyEnumerator = sheetSet.GetSheetEnumerator();

			ACSMCOMPONENTS24Lib.IAcSmComponent acSuComponent = acSyEnumerator.Next();
			while (acSuComponent != null)
			{
				// The type name is checked before the cast, so top-level sheets are passed over
				// here.
				if(acSuComponent.GetTypeName() == "AcSmSubset")
				{
					ACSMCOMPONENTS24Lib.AcSmSubset subset = (ACSMCOMPONENTS24Lib.AcSmSubset)acSuComponent;

					if(subset.GetName() == subSetName)
					{
						return subset;
					}
				}
				acSuComponent = acSyEnumerator.Next();
			}

			return null;
		}


		/// <summary>
		/// Walks the direct children of one subset, casting each to a sheet. It returns the first
		/// sheet whose name matches exactly and with case, or null when the enumerator runs out.
		/// </summary>
		private ACSMCOMPONENTS24Lib.AcSmSheet FindAutoCADSheet(ACSMCOMPONENTS24Lib.AcSmSubset subset, string sheetName)
		{
			documentEditorManager.WriteToDocumentEditorWindow("FindAutoCADSheet()", false);
			documentEditorManager.WriteToDocumentEditorWindow("   SubSet Name = " + subset.GetName(), false);
			documentEditorManager.WriteToDocumentEditorWindow("   Sheet Name = " + sheetName, false);
			documentEditorManager.WriteToDocumentEditorWindow(" ", false);

			ACSMCOMPONENTS24Lib.IAcSmEnumComponent acSyEnumerator = subset.GetSheetEnumerator();
			ACSMCOMPONENTS24Lib.AcSmSheet acSySheet = (ACSMCOMPONENTS24Lib.AcSmSheet)acSyEnumerator.Next();

			while (acSySheet != null)
			{
				if(acSySheet.GetName() == sheetName)
				{
					return acSySheet;
				}
				acSySheet = (ACSMCOMPONENTS24Lib.AcSmSheet)acSyEnumerator.Next();
			}

			return null;
		}

		#endregion


		#region SaveSheetDataChanges Method   -----------------------------------------------------------------------------------

		/// <summary>
		/// Writes edited sheet fields back into every sheet set in the project. As with
		/// SaveSheetSubsetChanges, an exception stops the loop after the current database is
		/// unlocked and closed.
		/// </summary>
		public void SaveSheetDataChanges(ECSO_ProjectData projectData)
		{
			documentEditorManager.WriteToDocumentEditorWindow("SaveSheetDataChanges()", false);


			// Create new instance of SheetSet Manager (Civil3D)
			ACSMCOMPONENTS24Lib.AcSmSheetSetMgr acSysheetSetMgr = new ACSMCOMPONENTS24Lib.AcSmSheetSetMgr();

			// Create new instance of SheetSet Database (Civil3D)
			ACSMCOMPONENTS24Lib.AcSmDatabase acSysheetSetDatabase = new ACSMCOMPONENTS24Lib.AcSmDatabase();

			// Create new instance of SheetSet (Civil3D)
			ACSMCOMPONENTS24Lib.AcSmSheetSet acSysheetset = new ACSMCOMPONENTS24Lib.AcSmSheetSet();

			// For all sheetsets in the SheetSetDataList
			foreach (ECSO_SheetSetData sheetSetData in projectData.SheetSetDataList)
			{
				// Open the sheetset and retrieve the SheetSet from it.
				acSysheetSetDatabase = acSysheetSetMgr.OpenDatabase(sheetSetData.DirectoryPath, false);
				acSysheetset = acSysheetSetDatabase.GetSheetSet();

				try
				{
					// Lock the database while it is being updated.
					AutoCADDatabaseUtilities.LockDatabase(acSysheetSetDatabase);

					// Process all sheet set components
					ProcessSheetSetComponents(sheetSetData, acSysheetset);
				}
				finally
				{
					// Unlock the database once it has been updated.
					AutoCADDatabaseUtilities.UnlockDatabase(acSysheetSetDatabase);

					// Close and save the sheetset file.
					acSysheetSetMgr.Close(acSysheetSetDatabase);
				}
			} // foreach (ECSO_SheetSetData sheetSetData in projectData.SheetSetDataList)
		}


		/// <summary>
		/// Walks the sheet set's top-level components, sending each subset to
		/// ProcessSubSetComponents and each top-level sheet straight to ProcessSheetComponents. Any
		/// other component type is ignored. A top-level sheet passes its own upper-cased name as
		/// the subset name, so it matches only entries whose OriginalComponentName equals that
		/// sheet name when case is ignored.
		/// </summary>
		private void ProcessSheetSetComponents(ECSO_SheetSetData sheetSetData, ACSMCOMPONENTS24Lib.AcSmSheetSet sheetSet)
		{
			// SheetSet Database Component
			ACSMCOMPONENTS24Lib.IAcSmComponent component;

			// Get the SheetSet Database Component enumerator
			ACSMCOMPONENTS24Lib.IAcSmEnumComponent enumerator = sheetSet.GetSheetEnumerator();

			// Get the next Sheetset Component...
			component = enumerator.Next();

			// While a component was found...
			while (component != null)
			{
				// Check if it is a Subset Component...
				if (component.GetTypeName() == "AcSmSubset")
				{
					// The component is a Subset Component...
					ACSMCOMPONENTS24Lib.AcSmSubset subset = (ACSMCOMPONENTS24Lib.AcSmSubset)component;

					// Process all the sheets in the subset...
					ProcessSubSetComponents(sheetSetData, subset);

				}
				// Else check if the component is a sheet type component...
				else if (component.GetTypeName() == "AcSmSheet")
				{
					// The component is a Sheet Component...
					ACSMCOMPONENTS24Lib.AcSmSheet sheet = (ACSMCOMPONENTS24Lib.AcSmSheet)component;

					// Process the sheet at the sheetset level...
					ProcessSheetComponents(sheetSetData, sheet, component.GetName().ToUpper());
				}
				// Get the next component
				component = enumerator.Next();
			}
		}


		/// <summary>
		/// Every sheet in the subset is checked against the edited data, with the subset's own name
		/// used for matching.
		/// </summary>
		private void ProcessSubSetComponents(ECSO_SheetSetData sheetSetData, ACSMCOMPONENTS24Lib.AcSmSubset subset)
		{
			//Get the first value from the enumerator
			ACSMCOMPONENTS24Lib.IAcSmEnumComponent enumerator = subset.GetSheetEnumerator();
			ACSMCOMPONENTS24Lib.AcSmSheet sheet = (ACSMCOMPONENTS24Lib.AcSmSheet)enumerator.Next();

			while (sheet != null)
			{
				ProcessSheetComponents(sheetSetData, sheet, subset.GetName());

				sheet = (ACSMCOMPONENTS24Lib.AcSmSheet)enumerator.Next();
			}
		}


		/// <summary>
		/// Searches only the entries held under SubSetDataList, not the sheet set's top-level
		/// SheetDataList. Every entry that matches is applied, so if two entries match the same
		/// sheet, the later one's values are the ones left on it.
		/// </summary>
		private void ProcessSheetComponents(ECSO_SheetSetData sheetSetData, ACSMCOMPONENTS24Lib.AcSmSheet sheet, string subsetName)
		{
			foreach (ECSO_SubSetData subSetData in sheetSetData.SubSetDataList)
			{
				foreach (ECSO_SheetData sheetData in subSetData.SheetDataList)
				{
					// File path, subset name and sheet name are compared with case ignored, and
					// the sheet number exactly. Matching on the Original* values lets an entry
					// find its sheet even after its new name or number was edited. For example,
					// sheet "plan-01" in subset "Roadway" matches OriginalSheetName "PLAN-01" and
					// OriginalComponentName "ROADWAY". Entries with NeedsSaving false are skipped.
					if(sheetData.DstFilePath.ToUpper() == sheet.GetDatabase().GetFileName().ToUpper() 
						&& sheetData.OriginalComponentName.ToUpper() == subsetName.ToUpper() 
						&& sheetData.OriginalSheetName.ToUpper() == sheet.GetName().ToUpper()
						&& sheetData.OriginalSheetNumber == sheet.GetNumber()
						&& sheetData.NeedsSaving)
					{
						UpdateAcSmSheet(sheetData, sheet);
					}
				}
			}
		}


		/// <summary>
		/// Writes the standard sheet fields and then the custom properties from the entry. Every
		/// field is set whether or not it changed.
		/// </summary>
		private void UpdateAcSmSheet(ECSO_SheetData sheetData, ACSMCOMPONENTS24Lib.AcSmSheet sheet)
		{
			documentEditorManager.WriteToDocumentEditorWindow("UpdateSheet()", false);
			documentEditorManager.WriteToDocumentEditorWindow("AutoCAD Sheet Name = " + sheet.GetName(), false);
			documentEditorManager.WriteToDocumentEditorWindow("Original Sheet Name = " + sheetData.OriginalSheetName.ToUpper(), false);
			documentEditorManager.WriteToDocumentEditorWindow("New Sheet Name = " + sheetData.SheetName.ToUpper(), false);

			// Update the AutoCAD sheet
			sheet.SetNumber(sheetData.SheetNumber);
			sheet.SetName(sheetData.SheetName);
			sheet.SetTitle(sheetData.SheetTitle);
			sheet.SetDesc(sheetData.SheetDescription);
			// The entry stores whether plotting is allowed, while the sheet stores the opposite
			// flag, so AllowPlotting true sets DoNotPlot false.
			sheet.SetDoNotPlot(!sheetData.AllowPlotting);

			// The same pull pattern as the sheet set pass: a priming Next, then a loop that runs
			// until value is null.
			ACSMCOMPONENTS24Lib.IAcSmEnumProperty propertyEnumerator = sheet.GetCustomPropertyBag().GetPropertyEnumerator();

			string name = "";
			ACSMCOMPONENTS24Lib.AcSmCustomPropertyValue value = null;
			propertyEnumerator.Next(out name, out value);

			while (value != null)
			{
				// Only properties whose flags equal CUSTOM_SHEET_PROP exactly are written; any
				// other property on the sheet is left alone.
				if (value.GetFlags() == ACSMCOMPONENTS24Lib.PropertyFlags.CUSTOM_SHEET_PROP)
				{
					switch (name)
					{
						case "County1":
							value.SetValue(sheetData.County1);
							break;
						case "County2":
							value.SetValue(sheetData.County2);
							break;
						case "County3":
							value.SetValue(sheetData.County3);
							break;
						case "DesignCheckedBy":
							value.SetValue(sheetData.DesignCheckedBy);
							break;
						case "DesignedBy":
							value.SetValue(sheetData.DesignedBy);
							break;
						case "DrawingCheckedBy":
							value.SetValue(sheetData.DrawingCheckedBy);
							break;
						case "DrawnBy":
							value.SetValue(sheetData.DrawnBy);
							break;
						case "eSignature":
							value.SetValue(sheetData.ESignature);
							break;
						case "FPID1":
							value.SetValue(sheetData.FPID1);
							break;
						case "FPID2":
							value.SetValue(sheetData.FPID2);
							break;
						case "FPID3":
							value.SetValue(sheetData.FPID3);
							break;
						case "ProjectDescription":
							value.SetValue(sheetData.ProjectDescription);
							break;
						case "Revision1":
							// RevisionN reads entry N-1 of RevisionDataList. A sheet that carries
							// the Revision8 properties therefore needs at least eight revision
							// entries in its data.
							value.SetValue(sheetData.RevisionDataList[0].RevisionNumber);
							break;
						case "RevisionBy1":
							value.SetValue(sheetData.RevisionDataList[0].RevisionBy);
							break;
						case "RevisionDate1":
							value.SetValue(sheetData.RevisionDataList[0].RevisionDate);
							break;
						case "RevisionDesc1":
							value.SetValue(sheetData.RevisionDataList[0].RevisionDesc);
							break;
						case "Revision2":
							value.SetValue(sheetData.RevisionDataList[1].RevisionNumber);
							break;
						case "RevisionBy2":
							value.SetValue(sheetData.RevisionDataList[1].RevisionBy);
							break;
						case "RevisionDate2":
							value.SetValue(sheetData.RevisionDataList[1].RevisionDate);
							break;
						case "RevisionDesc2":
							value.SetValue(sheetData.RevisionDataList[1].RevisionDesc);
							break;
						case "Revision3":
							value.SetValue(sheetData.RevisionDataList[2].RevisionNumber);
							break;
						case "RevisionBy3":
							value.SetValue(sheetData.RevisionDataList[2].RevisionBy);
							break;
						case "RevisionDate3":
							value.SetValue(sheetData.RevisionDataList[2].RevisionDate);
							break;
						case "RevisionDesc3":
							value.SetValue(sheetData.RevisionDataList[2].RevisionDesc);
							break;
						case "Revision4":
							value.SetValue(sheetData.RevisionDataList[3].RevisionNumber);
							break;
						case "RevisionBy4":
							value.SetValue(sheetData.RevisionDataList[3].RevisionBy);
							break;
						case "RevisionDate4":
							value.SetValue(sheetData.RevisionDataList[3].RevisionDate);
							break;
						case "RevisionDesc4":
							value.SetValue(sheetData.RevisionDataList[3].RevisionDesc);
							break;
						case "Revision5":
							value.SetValue(sheetData.RevisionDataList[4].RevisionNumber);
							break;
						case "RevisionBy5":
							value.SetValue(sheetData.RevisionDataList[4].RevisionBy);
							break;
						case "RevisionDate5":
							value.SetValue(sheetData.RevisionDataList[4].RevisionDate);
							break;
						case "RevisionDesc5":
							value.SetValue(sheetData.RevisionDataList[4].RevisionDesc);
							break;
						case "Revision6":
							value.SetValue(sheetData.RevisionDataList[5].RevisionNumber);
							break;
						case "RevisionBy6":
							value.SetValue(sheetData.RevisionDataList[5].RevisionBy);
							break;
						case "RevisionDate6":
							value.SetValue(sheetData.RevisionDataList[5].RevisionDate);
							break;
						case "RevisionDesc6":
							value.SetValue(sheetData.RevisionDataList[5].RevisionDesc);
							break;
						case "Revision7":
							value.SetValue(sheetData.RevisionDataList[6].RevisionNumber);
							break;
						case "RevisionBy7":
							value.SetValue(sheetData.RevisionDataList[6].RevisionBy);
							break;
						case "RevisionDate7":
							value.SetValue(sheetData.RevisionDataList[6].RevisionDate);
							break;
						case "RevisionDesc7":
							value.SetValue(sheetData.RevisionDataList[6].RevisionDesc);
							break;
						case "Revision8":
							value.SetValue(sheetData.RevisionDataList[7].RevisionNumber);
							break;
						case "RevisionBy8":
							value.SetValue(sheetData.RevisionDataList[7].RevisionBy);
							break;
						case "RevisionDate8":
							value.SetValue(sheetData.RevisionDataList[7].RevisionDate);
							break;
						case "RevisionDesc8":
							value.SetValue(sheetData.RevisionDataList[7].RevisionDesc);
							break;
						case "RoadNumber":
							value.SetValue(sheetData.RoadNumber);
							break;
						// The label includes the period and the space, and must match the property
						// name exactly.
						case "Struct. Project Name":
							value.SetValue(sheetData.StructProjectName);
							break;
						// The boolean is written as the text "YES" or "NO", not as a bool value.
						case "Obsolete":
							if (sheetData.MarkedAsObsolete)
							{
								value.SetValue("YES");
							}
							else
							{
								value.SetValue("NO");
							}
							break;
					}
				}

				// Advances to the next property. A null value ends the loop.
				propertyEnumerator.Next(out name, out value);
			}
		}

		#endregion

	}
}
