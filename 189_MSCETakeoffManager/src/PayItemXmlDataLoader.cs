/*
 * Completes each PayItemData in a list of element quantities by matching its pay item number
 * against PayItemID/ID in a corporate AECMERGE.xml catalogue and, when it exists, a
 * ProjectSpecificPayItems.xml under the active design file's workset folder. Matches from both
 * files are joined with the catalogue first and applied in turn, so a project entry overwrites the
 * catalogue's plain fields. Each match's Adhocs children then fill the quantity value, quantity
 * factor and named parameters. PayItemExist runs the same two-file lookup but only reports whether
 * a match exists.
 */
using Bentley.DgnPlatformNET;
using Bentley.MstnPlatformNET;
using PELTELIN.CADD.Bentley.Connect;
using PELTELIN.CADD.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace MSCETakeoffManager
{
    public class PayItemXmlDataLoader
    {
        /// <summary>
        /// This is the default catalogue path. Because the field is static, once PELTELIN_ASSETMANAGER
        /// overrides it, the override stays for the rest of the session, even for later calls where
        /// the variable is no longer defined.
        /// </summary>
        private static string AecMergeFilePath = PELTELINConnect2026Environment.OrganizationDirectoryReg + @"PELTELIN\Asset Manager\AECMERGE.xml";
        /// <summary>
        /// Prefix stripped from the active design file name to find the project folder; it is read
        /// once, when the class is first used.
        /// </summary>
        private static string WorkSetsDirectory = PELTELINConnect2026Environment.WorksetsDirectoryReg;
  
        /// <summary>
        /// Edits the PayItemData objects in place and returns nothing. Pay items with no match keep
        /// the values they already had. Exceptions from loading or querying the XML are not caught
        /// here, so they reach the caller with earlier pay items already updated.
        /// </summary>
        public static void LoadPayItemData(List<ElementQuantityData> elementQuantityDataList)
        {
            #region Load PayItem data from AECMERGE.xml
            if (ConfigurationManager.IsVariableDefined("PELTELIN_ASSETMANAGER"))
            {
                AecMergeFilePath = Path.Combine(ConfigurationManager.GetVariable("PELTELIN_ASSETMANAGER"), "AECMERGE.xml");
            }
            #endregion

            // Loaded once per call; XDocument.Load throws if the file at the current path is
            // missing or not well-formed.
            XDocument AECMERGE = XDocument.Load(AecMergeFilePath);
            // Computed once per call, so an active design file must be open before this method
            // runs.
            string projectSpecificPayItemsFilePath = GetProjectSpecificPayItemsFilePath();

            foreach (ElementQuantityData elementQuantityData in elementQuantityDataList)
            {
                foreach(PayItemData payItemData in elementQuantityData.PayItemDataList)
                {
                    #region Order of Searches
                    // Search corp file and project specific file
                    // If in both files get both sets of results
                    // Merge into one result

                    var results = from item in AECMERGE.Descendants("PayItem")
                                  where item.Element("PayItemID").Element("ID").Value == payItemData.PayItemNumber
                                  select new
                                  {
                                      // Element returns null for a missing child, so every
                                      // matching PayItem needs PayItemID/Type, GroupId,
                                      // SpecBookVersion, PayItemDescription, UnitOfMeasure with a
                                      // units attribute and the three compute method elements, or
                                      // reading Value throws when the query runs; only Adhocs may
                                      // be absent.
                                      payItemType = item.Element("PayItemID").Element("Type").Value,
                                      groupId = item.Element("GroupId").Value,
                                      specBookVersion = item.Element("SpecBookVersion").Value,
                                      description = item.Element("PayItemDescription").Value,
                                      unitOfMeasure = item.Element("UnitOfMeasure").Attribute("units").Value,
                                      computeMethod = item.Element("ComputeMethod").Value,
                                      computeMethod3D = item.Element("ComputeMethod3D").Value,
                                      computeMethodDescription = item.Element("ComputeMethodDescription").Value,
                                      Adhocs = item.Element("Adhocs"),
                                  };

                    if (File.Exists(projectSpecificPayItemsFilePath))
                    {
                        // This load sits inside the pay item loop, so the project file is read
                        // again for every pay item.
                        XDocument projectSpecificImages = XDocument.Load(projectSpecificPayItemsFilePath);
                        var resultsExtra = from item in projectSpecificImages.Descendants("PayItem")
                                           where item.Element("PayItemID").Element("ID").Value == payItemData.PayItemNumber
                                           select new
                                           {
                                               payItemType = item.Element("PayItemID").Element("Type").Value,
                                               groupId = item.Element("GroupId").Value,
                                               specBookVersion = item.Element("SpecBookVersion").Value,
                                               description = item.Element("PayItemDescription").Value,
                                               unitOfMeasure = item.Element("UnitOfMeasure").Attribute("units").Value,
                                               computeMethod = item.Element("ComputeMethod").Value,
                                               computeMethod3D = item.Element("ComputeMethod3D").Value,
                                               computeMethodDescription = item.Element("ComputeMethodDescription").Value,
                                               Adhocs = item.Element("Adhocs"),
                                           };

                        // Concat keeps catalogue matches ahead of project matches, which fixes the
                        // order in which they are applied below.
                        results = results.Concat(resultsExtra);

                    }

                    #endregion


                    // The queries are deferred: Any runs them up to the first match, and the
                    // foreach runs them again in full.
                    if (results.Any())
                    {
                        // Plain fields are overwritten by each match, so the last one wins; one
                        // catalogue match plus one project match leaves the project's description
                        // in place.
                        foreach (var item in results)
                        {
                            payItemData.PayItemType = item.payItemType;
                            payItemData.GroupId = item.groupId;
                            payItemData.SpecBookVersion = item.specBookVersion;
                            payItemData.Description = item.description;
                            // Unit and compute method text are stored upper-cased, which lets
                            // exact comparisons such as the "LS" check in SummaryTableDataLoader
                            // ignore the catalogue's casing.
                            payItemData.ComputeMethodData.UnitOfMeasure = item.unitOfMeasure.ToUpper();
                            payItemData.ComputeMethodData.ComputeMethod = item.computeMethod.ToUpper();
                            payItemData.ComputeMethodData.ComputeMethod3D = item.computeMethod3D.ToUpper();
                            payItemData.ComputeMethodData.ComputeMethodDescription = item.computeMethodDescription;

                            var computeMethodSplit = item.computeMethod.ToUpper();
                            // This keeps the compute method text before the first '='; for
                            // example, "AB=C" gives "AB". A compute method with no '=' is
                            // kept whole.
                            var computeMethod = computeMethodSplit.IndexOf("=") >= 0 ? computeMethodSplit.Remove(computeMethodSplit.IndexOf("=")) : computeMethodSplit;

                            #region Adhocs
                            // Adhoc Element
                            foreach (var adhoc in (item.Adhocs != null ? item.Adhocs.Elements() : Enumerable.Empty<XElement>()))
                            {
                                // Every adhoc child needs Name and Value attributes, or reading
                                // Value throws; names are upper-cased for comparison and values
                                // are kept as written.
                                var adhocName = adhoc.Attribute("Name").Value.ToUpper();
                                var adhocValue = adhoc.Attribute("Value").Value;

                                // QuantityValue and QuantityFactor are filled only while they
                                // equal the empty string, so the first non-empty value across all
                                // matches wins and a null value is never filled. With compute
                                // method "X=Y", an adhoc named "x" with value "5" sets an empty
                                // QuantityValue to "5". Because this test comes first, a prefix
                                // such as "DAYS" fills QuantityValue once, after which later DAYS
                                // adhocs fall through to Days.
                                if (adhocName == computeMethod && payItemData.ComputeMethodData.QuantityValue == "")
                                {
                                    payItemData.ComputeMethodData.QuantityValue = adhocValue;
                                }
                                else if (adhocName == "QF" && payItemData.ComputeMethodData.QuantityFactor == "")
                                {
                                    payItemData.ComputeMethodData.QuantityFactor = adhocValue;
                                }
                                else if (adhocName == "DAYS")
                                {
                                    payItemData.ComputeMethodData.Days = adhocValue;
                                }
                                else if (adhocName == "LAYERS")
                                {
                                    payItemData.ComputeMethodData.Layers = adhocValue;
                                }
                                else if (adhocName == "POUNDS")
                                {
                                    payItemData.ComputeMethodData.Pounds = adhocValue;
                                }
                                else if (adhocName == "RATE")
                                {
                                    payItemData.ComputeMethodData.Rate = adhocValue;
                                }
                                else if (adhocName == "SKIP")
                                {
                                    payItemData.ComputeMethodData.Skip = adhocValue;
                                }
                                else if (adhocName == "SLOPE")
                                {
                                    payItemData.ComputeMethodData.Slope = adhocValue;
                                }
                                else if (adhocName == "STRIPE")
                                {
                                    payItemData.ComputeMethodData.Stripe = adhocValue;
                                }
                                else if (adhocName == "THICKNESS")
                                {
                                    payItemData.ComputeMethodData.Thickness = adhocValue;
                                }
                                else if (adhocName == "WEIGHT")
                                {
                                    payItemData.ComputeMethodData.Weight = adhocValue;
                                }
                            }
                            #endregion
                        }
                    }
                    else
                    {
                        // This is the loop body's last statement, so skipping has no extra effect
                        // beyond leaving unmatched pay items as they were.
                        continue;
                    }
                }

            }
        }

        /// <summary>
        /// Takes the first folder below WorkSetsDirectory in the active file's path: with
        /// WorkSetsDirectory "W\" and active file "W\P1\Design\a.dgn", removing the prefix leaves
        /// "P1\Design\a.dgn", cutting at the first backslash leaves "P1", and the result is
        /// "W\P1\_meta_info\ProjectSpecificPayItems.xml". Replace removes every occurrence of the
        /// prefix, and if no backslash remains, IndexOf returns -1 and Remove throws.
        /// </summary>
        private static string GetProjectSpecificPayItemsFilePath()
        {
            string ProjectSpecificDirectory_3DData = Session.Instance.GetActiveDgnFile().GetFileName();
            string workSetsDirectoryFixed = ProjectSpecificDirectory_3DData.Replace(WorkSetsDirectory, "");
            var projectSpecificDirectory = workSetsDirectoryFixed.Remove(workSetsDirectoryFixed.IndexOf(@"\"));
            string projectSpecificPayItemsFilePath = Path.Combine(WorkSetsDirectory, projectSpecificDirectory, @"_meta_info\ProjectSpecificPayItems.xml");


            return projectSpecificPayItemsFilePath;
        }

        /// <summary>
        /// Uses the same derivation as GetProjectSpecificPayItemsFilePath with a different file
        /// name, so a change to one belongs in both; it does not check that the file exists.
        /// </summary>
        public static string GetProjectSpecificReportPayItemsFilePath()
        {
            string ProjectSpecificDirectory_3DData = Session.Instance.GetActiveDgnFile().GetFileName();
            string workSetsDirectoryFixed = ProjectSpecificDirectory_3DData.Replace(WorkSetsDirectory, "");
            var projectSpecificDirectory = workSetsDirectoryFixed.Remove(workSetsDirectoryFixed.IndexOf(@"\"));
            string projectSpecificReportPayItemsFilePath = Path.Combine(WorkSetsDirectory, projectSpecificDirectory, @"_meta_info\ProjectSpecificReportPayItems.xml");
            return projectSpecificReportPayItemsFilePath;
        }

        /// <summary>
        /// Reads the same two files as LoadPayItemData, including the PELTELIN_ASSETMANAGER
        /// override, but needs only PayItemID/ID from each entry; returns true if the number
        /// appears in either file.
        /// </summary>
        public static bool PayItemExist(string payItemNumber)
        {
            #region Load PayItem data from AECMERGE.xml
            if (ConfigurationManager.IsVariableDefined("PELTELIN_ASSETMANAGER"))
            {
                AecMergeFilePath = Path.Combine(ConfigurationManager.GetVariable("PELTELIN_ASSETMANAGER"), "AECMERGE.xml");
            }
            #endregion

            XDocument AECMERGE = XDocument.Load(AecMergeFilePath);

            var results = from item in AECMERGE.Descendants("PayItem")
                          where item.Element("PayItemID").Element("ID").Value == payItemNumber
                          select item;

            #region Project pay items check
            // Called even when the catalogue already holds a match, so an open design file whose
            // path fits the workset layout is needed for this check to return.
            string projectSpecificPayItemsFilePath = GetProjectSpecificPayItemsFilePath();
            if (File.Exists(projectSpecificPayItemsFilePath))
            {
                XDocument projectSpecificImages = XDocument.Load(projectSpecificPayItemsFilePath);

                var resultsExtra = from item in projectSpecificImages.Descendants("PayItem")
                                   where item.Element("PayItemID").Element("ID").Value == payItemNumber
                                   select item;

                results = results.Concat(resultsExtra);
            }
            #endregion

            // Concat is lazy, so Any stops at the first catalogue match without scanning the
            // project document, though that file has already been loaded above.
            if (results.Any())
                return true;
            else return false;
        }
    }
}
