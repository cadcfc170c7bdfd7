/*
 * Provides key-in commands that build or update a workset from a project folder, plus helpers that
 * read item-type data from the active model. Each workset command takes a folder path and splits
 * it into the last path segment, used as the workset name, and the parent folder. It then reads
 * project properties from the folder's _meta_info subfolder. PopulatePELTELINWorksetProperties
 * writes those properties into the .dgnws file beside the folder. CreatePELTELINWorkset first runs
 * ValidInputParameters, then creates the workset and copies a template cfg beside the folder. The
 * schema helpers chain together: GetItemTypeInstances calls GetSearchClasses, which calls
 * GetItemTypeSchema, which calls GetInternalSchemaName to drop the version suffix before the
 * lookup.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.IO;
using Bentley.EC.Persistence.Query;
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.Common.Xml;
using Bentley.DgnPlatformNET.DgnEC;
using Bentley.MstnPlatformNET.Internal;
using Bentley.ECObjects.Schema;
using Bentley.ECObjects.Instance;

namespace GalveRex
{
    /// <summary>
    /// Holds only static members, so no state is kept between key-in calls apart from what the
    /// platform session and workspace manager hold.
    /// </summary>
    class KeyinCommands
    {
        /// <summary>
        /// Updates the workset properties stored in the .dgnws file that sits beside the given
        /// folder. An empty argument falls back to the active workset's cfg moniker. Results are
        /// reported by message box rather than by a return value.
        /// </summary>
        public static void PopulatePELTELINWorksetProperties(string unparsed)
        {
            if (string.IsNullOrEmpty(unparsed))
            {
                DgnWorkSet workset = WorkSpaceManager.ActiveWorkSet;
                // The portable name is lowercased before .cfg is removed, so an uppercase .CFG
                // extension is stripped as well.
                unparsed = workset.CfgMoniker.PortableName.ToLower().Replace(".cfg", string.Empty);
            }
            

            // With no backslash, LastIndexOf returns -1, so the whole string becomes the workset
            // name and the folder is empty. Example: C:\Work\Proj1 gives index 7, name Proj1 and
            // folder C:\Work\.
            int folderIndex = unparsed.LastIndexOf('\\');
            string worksetName = unparsed.Substring(folderIndex + 1, unparsed.Length - folderIndex - 1);
            // Takes everything up to and including the last backslash, so parent folder names
            // are left intact.
            // The result keeps its trailing backslash, so the name can be appended directly.
            string worksetFolder = unparsed.Substring(0, folderIndex + 1);

            ProjectPropertiesXmlData projectPropertiesXmlData = new ProjectPropertiesXmlData();
            // The argument is treated as the workset's own folder, so metadata is read from inside
            // it while the .dgnws file is looked for beside it.
            string metaInfoFolder = unparsed + "\\_meta_info";    
            // A missing _meta_info folder is treated as holding no matching files.
            var files = Directory.Exists(metaInfoFolder) ? Directory.GetFiles(metaInfoFolder, "projectproperties*.xml") : new string[0];
            // Exactly one match is required; zero matches and several matches each get their own
            // error message below.
            if (files.Count()==1)
            {
                string fileName = files[0];
                // The found path is checked again before reading; if it is gone, the else branch
                // further down aborts with a message.
                if (File.Exists(fileName))
                {
                projectPropertiesXmlData = ProjectPropertiesXmlData.DeserializeProjectPropertiesXMLFile(fileName);
                formWorksetProperties frmVendorprops = new formWorksetProperties();

                // Example: C:\Work\Proj1 gives C:\Work\Proj1.dgnws, a file next to the folder
                // rather than inside it.
                string dgnWsFileName = worksetFolder + worksetName + ".dgnws";
                if (File.Exists(dgnWsFileName))
                {               
                    //Extract Workset file
                    DgnDocument dgnWorkSetFile = DgnDocument.CreateForLocalFile(dgnWsFileName);
                    DgnFileOpenMode openMode = DgnFileOpenMode.PreferablyReadWrite;
                    // PreferablyReadWrite asks for write access, which the Write and
                    // ProcessChanges calls further down rely on to persist the changes.
                    DgnFileOwner dgnFileOwner = DgnFile.Create(dgnWorkSetFile, openMode);
                    StatusInt status = StatusInt.Error;
                    dgnFileOwner.DgnFile.LoadDgnFile(out status);
                    DgnFile dgnFile = dgnFileOwner.DgnFile;

                    // If the file holds no workset info, no properties are written and no message
                    // is shown.
                    if (DgnWorkSetInfo.ExistsOnDgnFile(dgnFile))
                    {
                        DgnWorkSetInfo dgnWorkSetInfo = DgnWorkSetInfo.ExtractFromDgnFile(dgnFile);

                        WorkSetStatus wsStatus;
                        // Each property is removed and then added again, so rerunning the command
                        // replaces the earlier values.
                        wsStatus = dgnWorkSetInfo.RemoveProperty("CertificateOfAuthorization");                      
                        // CertificateOfAuthorization, EngineerOfRecord and EngineerOfRecordNumber
                        // are always set to empty strings rather than taken from the XML.
                        wsStatus = dgnWorkSetInfo.AddProperty("CertificateOfAuthorization", "");

                        wsStatus=dgnWorkSetInfo.RemoveProperty("ContractDate");
                        wsStatus = dgnWorkSetInfo.AddProperty("ContractDate", projectPropertiesXmlData.ContractInformation.Date);
                        wsStatus = dgnWorkSetInfo.RemoveProperty("ContractNumber");
                        wsStatus = dgnWorkSetInfo.AddProperty("ContractNumber", projectPropertiesXmlData.ContractInformation.ContractNumber);

                        string counties=string.Empty;
                        string countyGids = string.Empty;
                        string mileposts=string.Empty;
                        string sections=string.Empty;
                        string subsections=string.Empty;
                        string sectionDescriptions = string.Empty;
                        // Every list gets a leading comma per entry, trimmed later, so entries
                        // stay in location order. Mileposts are stored as begin:end pairs, e.g.
                        // 1.2 and 3.4 give 1.2:3.4.
                        foreach (ProjectPropertiesXmlData.LocationXmlData location in projectPropertiesXmlData.Locations.Location)
                        {
                            counties = counties + "," + location.CountyName;
                            countyGids = countyGids + "," + location.CountyCode;
                            mileposts = mileposts +"," + location.BeginningMilepost + ":" + location.EndingMilepost;
                            sections = sections + "," + location.Section;
                            subsections = subsections + "," + location.SubSection;
                            sectionDescriptions = sectionDescriptions + "," + location.SectionDescription;
                        }

                        wsStatus = dgnWorkSetInfo.RemoveProperty("CountyNames");
                        // TrimStart removes every leading comma, so empty values at the start are
                        // dropped too. For example, counties empty then A build ,,A and store A,
                        // which can leave this list shorter than the others. With no locations, an
                        // empty string is stored.
                        wsStatus = dgnWorkSetInfo.AddProperty("CountyNames", counties.TrimStart(','));

                        wsStatus = dgnWorkSetInfo.RemoveProperty("CountyNumbers");
                        wsStatus = dgnWorkSetInfo.AddProperty("CountyNumbers", countyGids.TrimStart(','));

                        wsStatus = dgnWorkSetInfo.RemoveProperty("District");
                        wsStatus = dgnWorkSetInfo.AddProperty("District", projectPropertiesXmlData.District);

                        wsStatus = dgnWorkSetInfo.RemoveProperty("EngineerOfRecord");
                        wsStatus = dgnWorkSetInfo.AddProperty("EngineerOfRecord", "");

                        wsStatus = dgnWorkSetInfo.RemoveProperty("EngineerOfRecordNumber");
                        wsStatus = dgnWorkSetInfo.AddProperty("EngineerOfRecordNumber", "");

                        wsStatus = dgnWorkSetInfo.RemoveProperty("FinancialProjectNumber");
                        // Composed as Item-Segment-PhaseGroupPhaseType-Sequence, with PhaseGroup
                        // and PhaseType joined without a dash. For example, 123456, 1, 5, 2 and 01
                        // give 123456-1-52-01.
                        wsStatus = dgnWorkSetInfo.AddProperty("FinancialProjectNumber",projectPropertiesXmlData.FinancialIdentificationNumber.Item + "-" +
                                projectPropertiesXmlData.FinancialIdentificationNumber.Segment + "-" +
                                projectPropertiesXmlData.FinancialIdentificationNumber.PhaseGroup + projectPropertiesXmlData.FinancialIdentificationNumber.PhaseType + "-" +
                                projectPropertiesXmlData.FinancialIdentificationNumber.Sequence);

                        wsStatus = dgnWorkSetInfo.RemoveProperty("FirmName");
                        wsStatus = dgnWorkSetInfo.AddProperty("FirmName", projectPropertiesXmlData.ContractInformation.FirmName);
                        wsStatus = dgnWorkSetInfo.RemoveProperty("MilePosts");
                        wsStatus = dgnWorkSetInfo.AddProperty("MilePosts",mileposts.TrimStart(','));

                        wsStatus = dgnWorkSetInfo.RemoveProperty("ProjectManager");
                        wsStatus = dgnWorkSetInfo.AddProperty("ProjectManager", projectPropertiesXmlData.ProjectManager);

                        wsStatus = dgnWorkSetInfo.RemoveProperty("SectionDescriptions");
                        wsStatus = dgnWorkSetInfo.AddProperty("SectionDescriptions", sectionDescriptions.TrimStart(','));
                        wsStatus = dgnWorkSetInfo.RemoveProperty("Sections");
                        wsStatus = dgnWorkSetInfo.AddProperty("Sections", sections.TrimStart(','));

                        string stateroads = string.Empty;
                        // Uses the same comma join as the location lists, e.g. roads 10 and 20 are
                        // stored as 10,20.
                        foreach (ProjectPropertiesXmlData.StateRoadXmlData stateRoad in projectPropertiesXmlData.StateRoads.StateRoad)
                        {
                            stateroads = stateroads + "," + stateRoad.StateRoadNumber;
                        }
                        wsStatus = dgnWorkSetInfo.RemoveProperty("StateRoadNumbers");
                        wsStatus = dgnWorkSetInfo.AddProperty("StateRoadNumbers", stateroads.TrimStart(','));

                        wsStatus = dgnWorkSetInfo.RemoveProperty("VendorNumber");
                        wsStatus = dgnWorkSetInfo.AddProperty("VendorNumber", projectPropertiesXmlData.ContractInformation.VendorNumber);
                       
                        // The name comes from the path argument, not from the XML, while the
                        // description comes from the XML.
                        dgnWorkSetInfo.Name = worksetName;
                        dgnWorkSetInfo.Description = projectPropertiesXmlData.ProjectDescription;
                        // Write stores the info in the open file. SetFullSaveFlag marks the file
                        // for a full save, and ProcessChanges saves it before it is released.
                        wsStatus = dgnWorkSetInfo.Write(dgnFile);
                        dgnFile.SetFullSaveFlag();
                        dgnFile.ProcessChanges(DgnSaveReason.UserInitiated);
                        dgnFile.Release();
                        MessageBox.Show("Workset properties saved");
                        }
                        }
                    }
                else
                {
                // Reached when the single matched path no longer exists at the File.Exists check.
                MessageBox.Show("ProjectProperties.xml file found in project\r\nProcess Aborted");
                }
            }
            else if (files.Count() > 1)
            {
                MessageBox.Show("Multiple ProjectProperties.xml files located in the the _meta_info folder\r\nWorkset properties cannot be set", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else
            {
                MessageBox.Show("No ProjectProperties.xml files found in the the _meta_info folder\r\nWorkset properties cannot be set", "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }

        }


        /// <summary>
        /// Creates a workset named after the last segment of the target folder, then copies the
        /// template cfg to a file beside that folder. ValidInputParameters must confirm the folder
        /// and the template cfg exist before anything is created.
        /// </summary>
        public static void CreatePELTELINWorkset(string unparsed)
        {
            if (string.IsNullOrEmpty(unparsed))
            {
                ShowParameterError(unparsed);
                return;
            }

            // Uses the same split as PopulatePELTELINWorksetProperties: C:\Work\Proj1 yields the
            // name Proj1 and the folder C:\Work\.
            int folderIndex = unparsed.LastIndexOf('\\');
            string worksetName = unparsed.Substring(folderIndex + 1, unparsed.Length - folderIndex - 1);
            string worksetFolder = unparsed.Substring(0, folderIndex + 1);

            string workSpaceName = Bentley.DgnPlatformNET.ConfigurationManager.GetVariable("_USTN_WORKSPACENAME");
            // The first fetched workspace is the fallback when no name matches
            // _USTN_WORKSPACENAME. The match ignores case, and when several workspaces match, the
            // last one wins. An empty workspace list makes the indexer throw.
            IList<DgnWorkSpace> dgnWorkSpaces = WorkSpaceManager.FetchWorkSpaces();
            DgnWorkSpace currentWorkSpace = dgnWorkSpaces[0];
            foreach (DgnWorkSpace dgnWorkSpace in dgnWorkSpaces)
            {
                if (string.Equals(dgnWorkSpace.Name, workSpaceName, StringComparison.OrdinalIgnoreCase))
                {
                    currentWorkSpace = dgnWorkSpace;
                }
            }

            //Get Source Workset
            DgnWorkSet sourceWorkSet = WorkSpaceManager.ActiveWorkSet;
            // Validation shows its own message on failure, so a false result simply ends the
            // method.
            if (ValidInputParameters(unparsed))
            {
                // Populate new workset properties
                ProjectPropertiesXmlData projectPropertiesXmlData = new ProjectPropertiesXmlData();
                // The file name is fixed to projectproperties.xml, unlike the wildcard search in
                // PopulatePELTELINWorksetProperties.
                projectPropertiesXmlData = ProjectPropertiesXmlData.DeserializeProjectPropertiesXMLFile(unparsed + "\\_meta_info\\projectproperties.xml");

                // Create new workset
                DgnWorkSet targetWorkSet = null;

                WorkSetClonerOptions options = new WorkSetClonerOptions(currentWorkSpace, "C:\\Worksets\\PELTELIN\\Clone1", "C:\\Worksets\\PELTELIN\\0_WORKSET_TEMPLATE");
                // The target folder is passed as all three workset paths. The template cfg is
                // copied only when creation succeeds.
                CreateWorkItemStatus status = WorkSpaceManager.CreateWorkSet(ref targetWorkSet, currentWorkSpace, worksetName, projectPropertiesXmlData.ProjectDescription, unparsed, unparsed, unparsed,null);
                // Any status other than Success stops before the cfg copy and shows the status
                // name.
                if (status != CreateWorkItemStatus.Success)
                {
                    MessageBox.Show("Workset could not be created: " + status, "Workset creation failed", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
                // The template path is derived from this DLL's location.
                // "...\\organization-civil\\peltelin\\mdlapps\\galverex.dll" maps to
                // "...\\workspaces\\peltelin\\worksets\\0_WORKSET_TEMPLATE.cfg". This must match
                // the check in ValidInputParameters.
                string cfgTemplateFileName = Assembly.GetExecutingAssembly().Location.ToLower().Replace("galverex.dll", string.Empty);
                cfgTemplateFileName = cfgTemplateFileName.ToLower().Replace("organization-civil\\peltelin\\mdlapps", "workspaces\\peltelin\\worksets");
                cfgTemplateFileName = cfgTemplateFileName + "0_WORKSET_TEMPLATE.cfg";                
                // The copy overwrites an existing cfg of the same name. Example: target
                // C:\Work\Proj1 writes C:\Work\Proj1.cfg.
                File.Copy(cfgTemplateFileName, worksetFolder + worksetName +  ".cfg",true);

            }
        }
        /// <summary>
        /// Returns true only when the argument is non-empty, names an existing folder, and the
        /// template cfg exists at the path derived from the DLL location.
        /// </summary>
        private static bool ValidInputParameters(string unparsed)
        {            
            bool validInputParameter = false;
             if(string.IsNullOrEmpty(unparsed))
            {
                ShowParameterError(unparsed); 
                return validInputParameter;
            }
            else
            {                
                string validationMessage = string.Empty;
                // A missing folder leaves the result false, with no message box shown here.
                if (!Directory.Exists(unparsed))
                {
                    validationMessage = validationMessage + "Folder: " + unparsed + " does not exist\r\n";
                }
                else
                {
                    // ToLower runs before the Replace calls, so the DLL file name and folder names
                    // are matched whatever their case on disk.
                    string cfgTemplateFileName = Assembly.GetExecutingAssembly().Location.ToLower().Replace("galverex.dll", string.Empty);
                    cfgTemplateFileName = cfgTemplateFileName.ToLower().Replace("organization-civil\\peltelin\\mdlapps", "workspaces\\peltelin\\worksets");
                    cfgTemplateFileName = cfgTemplateFileName + "0_WORKSET_TEMPLATE.cfg";
                    if (!File.Exists(cfgTemplateFileName))
                    {
                        string message = "Template Cfg file not found";
                        message = message + "\r\nExpected location: " + cfgTemplateFileName ;
                        MessageBox.Show(message, "Template Cfg Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    }                  
                    else
                    {
                        validInputParameter = true;
                    }
                }
                return validInputParameter;
            }
        }
        /// <summary>
        /// The received argument is echoed in the message, so an empty one appears as nothing after
        /// its label.
        /// </summary>
        private static void ShowParameterError(string unparsed)
        {
            MessageBox.Show("Valid input parameter not passed with command " + "\n\r" +
                                      "Input Parameter Passed: " + unparsed  + "\r\n" +
                                      "Required Parameter: Workset target folder" + "\n\r",
                                       "Workset creation failed", MessageBoxButtons.OK, MessageBoxIcon.Hand);
        }

        /// <summary>
        /// Looks up the sheet index schema in the active model and gathers its schema names,
        /// instances and classes into local lists. Nothing is displayed or returned.
        /// </summary>
        public static void ShowSheetIndexInfo(string unparsed)
        {
            List<string> schemaNames = GetSchemasNamesForModel();
            // A null schema ends the method early, as in GetSearchClasses.
            IECSchema iecShema = GetItemTypeSchema("SheetIndexCustomPropertiesSchema.01.00");
            if (iecShema == null)
                return;
            // Passing true makes the instance search include referenced models.
            List<IDgnECInstance> iDgnECInstance = GetItemTypeInstances("SheetIndexCustomPropertiesSchema.01.00", true);
            List<IECClass> iECClass = new List<IECClass>();

            foreach (IECClass searchClass in iecShema.GetClasses())
            {
                iECClass.Add(searchClass);
            }
        }

    /*
    /// <summary> Builds an array of the ECSchema Names found
    /// in the Active DgnModel </summary>
    /// <returns> A list of schemas respent by their short name.
    /// Ex: SheetIndexCustomPropertiesSchema.01.001 </returns>
    */
        public static List<string> GetSchemasNamesForModel()
        {
            List<string> schemaNames = new List<string>();          
            DgnECManager manager = DgnECManager.Manager;
            // ReferencedModelScopeOption.None limits discovery to the active model itself. The
            // cast throws InvalidCastException if the returned collection is not a List<string>.
            schemaNames = (List<string>)manager.DiscoverSchemasForModel(Session.Instance.GetActiveDgnModel(), ReferencedModelScopeOption.None, false);
            return schemaNames;
        }

        /*
        /// <summary> Builds a schema object based on the
        /// name that is passed </summary>
        /// <param name = "schemaName">Short Name of schema to return
        /// EX: SheetIndexCustomPropertiesSchema.01.001 </param>
        /// <returns> Schema object represented by the name passed in</returns>
        */
        public static IECSchema GetItemTypeSchema(string schemaName)
        {
            // The version suffix is stripped because the lookup below takes major version 1 and
            // minor version 0 as separate arguments and matches the latest compatible version. The
            // version in the argument therefore plays no part in the lookup.
            string internalSchemaName = GetInternalSchemaName(schemaName);

            StringBuilder errorMessage = new StringBuilder();
            bool includeReferencedFiles = true;

            DgnModelRef currentDgnModelRef = Session.Instance.GetActiveDgnModelRef();
            // DgnECHostType.All with references included searches every host kind in the active
            // model ref and its attachments. This is wider than the element-only scope used when
            // finding instances.
            FindInstancesScopeOption fiso = new FindInstancesScopeOption(DgnECHostType.All, includeReferencedFiles);
            FindInstancesScope fis = FindInstancesScope.CreateScope(currentDgnModelRef, fiso);
            // Returns null when no schema matches; ShowSheetIndexInfo and GetSearchClasses both
            // test for that.
            IECSchema foundSchema = DgnECManager.Manager.LocateSchemaInScope(fis, internalSchemaName, 1, 0, SchemaMatchType.LatestCompatible);
            return foundSchema;
        }
        /*
        /// <summary> Schema names are reported with their version
        /// appended, like this: SheetIndexCustomPropertiesSchema.01.001
        /// This function will return the ECSchema name
        /// that will work on the Schema object in GetItemTypeIntstsances() </summary>
        /// <param name = "name">Name of schema to convert
        /// EX: SheetIndexCustomPropertiesSchema.01.001 </param>
        /// <returns> Converted schema name.
        /// Ex: SheetIndexCustomPropertiesSchema </returns>
        */
        public static string GetInternalSchemaName(string name)
        {
            // TrimEnd treats the suffix as a set of characters, not a string: for .01.00 the set
            // is '.', '0' and '1'. Trailing characters are removed until one outside the set
            // appears. So SheetIndexCustomPropertiesSchema.01.00 becomes
            // SheetIndexCustomPropertiesSchema, but a base name ending in 0 or 1 loses those
            // digits too. With no dot, IndexOf gives -1 and Substring throws.
            int index = name.IndexOf(".");
            string schemaName = name.Substring(index);
            name = name.TrimEnd(schemaName.ToCharArray());
            return name;
        }
        /*
        /// <summary> Builds a schema object based on the
        /// name that is passed </summary>
        /// <param name = "schemaName">Short Name of schema to return
        /// EX: SheetIndexCustomPropertiesSchema.01.001 </param>
        /// <param name = "includeReferences">Determines if linked Ec schemas are
        /// included in the generation of ECSchema objects </param>
        /// <returns> List of IDgnECInstances found in the Active DgnModel
        /// Returned in list form since it's easier to work with than an
        /// enumerator object </returns>
        */
        public static List<IDgnECInstance> GetItemTypeInstances(string schemaName, bool includeReferrences)
        {
            // A schema that cannot be found yields an empty class array, which is still passed on
            // to the query.
            IECClass[] searchClasses = GetSearchClasses(schemaName);
            IQueryable<IDgnECInstance> itemTypeInstances = GetItemTypeInstances(searchClasses, schemaName, includeReferrences);
            // ToList runs through the query results and copies them into a list for the caller.
            return itemTypeInstances.ToList<IDgnECInstance>();
        }

        public static IQueryable<IDgnECInstance> GetItemTypeInstances(IECClass[] classes, string schemaName, bool includeReferences)
        {
            ECQuery ecQuery = new ECQuery(classes);
            // SelectAllProperties asks for every property of each queried class, not a chosen
            // subset.
            ecQuery.SelectClause.SelectAllProperties = true;
            DgnECManager ecManager = DgnECManager.Manager;

            // Ultimately we don't want to search all over but only the active model
            DgnModelRef dgnModelRef = Session.Instance.GetActiveDgnModelRef();
            // The Element host type restricts the search to element-hosted instances, and
            // includeReferences decides whether attached references are searched.
            FindInstancesScopeOption fiso = new FindInstancesScopeOption(DgnECHostType.Element, includeReferences);
            FindInstancesScope fis = FindInstancesScope.CreateScope(dgnModelRef, fiso);

            DgnECInstanceCollection itemTypeInstances = ecManager.FindInstances(
                fis, ecQuery);
            // AsQueryable wraps the collection; the string overload turns it into a list.
            return itemTypeInstances.AsQueryable();
        }
        /*
        /// <summary> Builds a list of ECclass objects contained in the
        /// IECSchema object builds from the schema name passed in </summary>
        ///<param name = "schemaName">Name of schema to return classes for
        /// EX: SheetIndexCustomPropertiesSchema.01.001 </param>
        /// <returns> Array of objects that represent ECSchema classes </returns>
        */
        public static IECClass[] GetSearchClasses(string schemaName)
        {
            List<IECClass> classes = new List<IECClass>();
            IECSchema itemTypeSchema = GetItemTypeSchema(schemaName);

            // A schema that cannot be found gives an empty array rather than null, so callers can
            // pass the result on without a null check.
            if (itemTypeSchema == null)
                return classes.ToArray();

            foreach (IECClass searchClass in itemTypeSchema.GetClasses())
            {
                classes.Add(searchClass);
            }
            return classes.ToArray();
        }
    }
}
