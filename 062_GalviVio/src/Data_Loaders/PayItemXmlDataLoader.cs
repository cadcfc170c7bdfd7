/*
 * Turns pay item ids into full pay item records by reading an AECMERGE-style XML file, and builds
 * category trees for display. LoadPayItemData walks an object's pay item XData and keeps each
 * string entry whose id is numeric and selected. It looks that id up among PayItem elements,
 * copies descriptive fields and adhoc parameters into a PayItemData, and appends it to the
 * object's list. Ids with no match queue an error event instead. GetCategorizedPayItems reads
 * category ranges from FloridaCategories.XML, then calls GetCategoryPayItems once per category to
 * gather the PayItem elements whose first four id digits fall in the range.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

using GalviVio.Data_Classes;

using PELTELIN.CADD.Common;
using PELTELIN.CADD.Civil3D;

using static QuantityTakeoffManagerCore.QuantityTakeoffManager;

using Autodesk.AECC.Interop.Land;

namespace GalviVio.Data_Loaders {
    internal class PayItemXmlDataLoader {
        /// <summary>
        /// Passes an empty selection, which the overload below treats as "load every numeric pay
        /// item id".
        /// </summary>
        internal static bool LoadPayItemData(QuantityTakeoffObjectData quantityTakeoffObjectData, string aecMergeFilePath) =>
            LoadPayItemData(quantityTakeoffObjectData, new List<string>(), aecMergeFilePath);

        /// <summary>
        /// Returns true only when an exception stopped loading; items added before the failure stay
        /// in PayItemDataList. An id that is not found does not change the return value and only
        /// queues an event.
        /// </summary>
        internal static bool LoadPayItemData(QuantityTakeoffObjectData quantityTakeoffObjectData, List<string> selectedPayItemIds, string aecMergeFilePath) {
            bool errorFound = false;
            // Tracks the id being processed, so the error dialog can name where loading stopped.
            string errorLocation = "";
            try {
                foreach (Autodesk.AutoCAD.DatabaseServices.TypedValue payItemData in quantityTakeoffObjectData.PayItemXData.EntityPayItemDataList) {
                    // The type code is compared as text. 1000 is the XData string group code, so
                    // application-name and other entries are skipped.
                    if (payItemData.TypeCode.ToString() == "1000") {
                        PayItemData payItem = new PayItemData {
                            PayItemId = payItemData.Value.ToString()
                        };
                        errorLocation = payItem.PayItemId;
                        // Ids that fail the numeric check are skipped without any message.
                        if (Utilities.IsNumericPayItemId(payItem.PayItemId)) {
                            // An empty selection means no filter. Otherwise an id loads only on an
                            // exact string match; for example, with a selection of two ids, every
                            // other id is skipped.
                            if ((selectedPayItemIds.Count <= 0) || ((selectedPayItemIds.Count > 0) && (selectedPayItemIds.Contains(payItem.PayItemId)))) {
                                // The file is parsed again for every id that passes the filters. A
                                // missing file raises FileNotFoundException, which is handled
                                // below.
                                XDocument xDocument = XDocument.Load(aecMergeFilePath);
                                // Matches by exact string equality on PayItemID/ID. A PayItem
                                // element without those children makes the query throw into the
                                // general catch.
                                IEnumerable<XElement> query = from item in xDocument.Descendants("PayItem")
                                                              where item.Element("PayItemID").Element("ID").Value == payItem.PayItemId
                                                              select item;
                                // Lazy projection. Adhocs may be absent, but every other element
                                // and the units attribute must exist, or enumeration throws.
                                var query2 = from item in query
                                             select new {
                                                 payItemType = item.Element("PayItemID").Element("Type").Value,
                                                 groupId = item.Element("GroupId").Value,
                                                 specBookVersion = item.Element("SpecBookVersion").Value,
                                                 description = item.Element("PayItemDescription").Value,
                                                 unitOfMeasure = item.Element("UnitOfMeasure").Attribute("units").Value,
                                                 computeMethod = item.Element("ComputeMethod").Value,
                                                 computeMethodDescription = item.Element("ComputeMethodDescription").Value,
                                                 Adhocs = item.Element("Adhocs")
                                             };

                                // Any() and the foreach below each run the query again.
                                if (query2.Any()) {
                                    // If several PayItem elements share the id, each one
                                    // overwrites the fields in turn, so the last match wins, yet
                                    // payItem is added only once.
                                    foreach (var element in query2) {
                                        payItem.PayItemType = element.payItemType;
                                        payItem.GroupId = element.groupId;
                                        payItem.SpecBookVersion = element.specBookVersion;
                                        payItem.Description = element.description;
                                        payItem.ComputeMethodData.UnitOfMeasure = element.unitOfMeasure.ToUpper();
                                        payItem.ComputeMethodData.ComputeMethod = element.computeMethod.ToUpper();
                                        payItem.ComputeMethodData.ComputeMethodDescription = element.computeMethodDescription;
                                        // A missing Adhocs element is treated as having no adhocs.
                                        foreach (XElement adhoc in (element.Adhocs != null ? element.Adhocs.Elements() : Enumerable.Empty<XElement>())) {
                                            // The name is upper-cased before comparison and the
                                            // value is kept as written. An adhoc without a Name or
                                            // Value attribute throws.
                                            string adhocName = adhoc.Attribute("Name").Value.ToUpper(), adhocValue = adhoc.Attribute("Value").Value;
                                            // The name is compared with the unit text as read, not
                                            // the upper-cased copy, and this branch is tried
                                            // first. For example, unit "LF" with adhoc LF=12 sets
                                            // QuantityValue to "12". Unknown names are ignored,
                                            // and a repeated name overwrites the earlier value.
                                            if (adhocName == element.unitOfMeasure) {
                                                payItem.ComputeMethodData.QuantityValue = adhocValue;
                                            } else if (adhocName == "QF") {
                                                payItem.ComputeMethodData.QuantityFactor = adhocValue;
                                            } else if (adhocName == "CYCLES") {
                                                payItem.ComputeMethodData.Cycles = adhocValue;
                                            } else if (adhocName == "DAYS") {
                                                payItem.ComputeMethodData.Days = adhocValue;
                                            } else if (adhocName == "LAYERS") {
                                                payItem.ComputeMethodData.Layers = adhocValue;
                                            } else if (adhocName == "POUNDS") {
                                                payItem.ComputeMethodData.Pounds = adhocValue;
                                            } else if (adhocName == "RATE") {
                                                payItem.ComputeMethodData.Rate = adhocValue;
                                            } else if (adhocName == "SKIP") {
                                                payItem.ComputeMethodData.Skip = adhocValue;
                                            } else if (adhocName == "SLOPE") {
                                                payItem.ComputeMethodData.Slope = adhocValue;
                                            } else if (adhocName == "STRIPE") {
                                                payItem.ComputeMethodData.Stripe = adhocValue;
                                            } else if (adhocName == "THICKNESS") {
                                                payItem.ComputeMethodData.Thickness = adhocValue;
                                            } else if (adhocName == "WEIGHT") {
                                                payItem.ComputeMethodData.Weight = adhocValue;
                                            }
                                        }
                                    }
                                    // Reached only when at least one PayItem matched.
                                    quantityTakeoffObjectData.PayItemDataList.Add(payItem);
                                } else {
                                    // A missing id is reported through the shared event list
                                    // rather than treated as a failure.
                                    EventViewerData eventViewerData = new EventViewerData(AeccEventMessageType.aeccEventMessageError) {
                                        Message = "Pay Item \"" + payItem.PayItemId + "\" Not Found in AECMERGE.xml"
                                    };
                                    EventViewerMessageList.Add(eventViewerData);
                                }
                            }
                        }
                    }
                }
            } catch (FileNotFoundException fnfe) {
                MessageBox.Show("Unable to load Pay Item data!\n\nMessage: " + fnfe.Message + "\n\nPay Item Id = " + errorLocation, "LoadPayItemData", MessageBoxButtons.OK, MessageBoxIcon.Error);
                PELTELIN.CADD.Common.Utilities.WriteToLogFile(LogFilePath, "Unable to Load Pay Item Data.", fnfe);
                ErrorsFound = true;
                errorFound = true;
            } catch (Exception e) {
                MessageBox.Show("Unable to load Pay Item data!\n\nMessage: " + e.Message + "\n\nPay Item Id = " + errorLocation, "LoadPayItemData", MessageBoxButtons.OK, MessageBoxIcon.Error);
                PELTELIN.CADD.Common.Utilities.WriteToLogFile(LogFilePath, "Unable to Load Pay Item Data.", e);
                ErrorsFound = true;
                errorFound = true;
            }
            return errorFound;
        }
        /// <summary>
        /// Returns one CategoryDisplayData per category element, in file order. On any exception it
        /// returns the categories built so far.
        /// </summary>
        internal static List<CategoryDisplayData> GetCategorizedPayItems(string aecMergeFilePath) {
            List<CategoryDisplayData> categorizedPayItemsList = new List<CategoryDisplayData>();
            try {
                // The path is joined by plain concatenation, so LocalDirectoryReg must end with a
                // directory separator.
                XDocument xDocument = XDocument.Load(PELTELINAutoCADEnvironment.LocalDirectoryReg + @"Data\Pay Item Data\" + "FloridaCategories.XML");
                // Each category element must carry title, description, start and end attributes; a
                // missing one throws during enumeration.
                var query = from item in xDocument.Descendants("categories").Descendants("category")
                            select new {
                                title = item.Attribute("title").Value,
                                description = item.Attribute("description").Value,
                                start = item.Attribute("start").Value,
                                end = item.Attribute("end").Value
                            };

                // AECMERGE.xml is loaded once here and shared by every category, unlike
                // LoadPayItemData, which reloads it for each id.
                XDocument xDocument2 = XDocument.Load(aecMergeFilePath);
                foreach (var element in query) {
                    CategoryDisplayData category = new CategoryDisplayData {
                        PayItemId = element.title,
                        Description = element.description
                    };
                    // The category title goes into PayItemId. Start and end are parsed as Int32,
                    // and a non-numeric value throws into the catch below.
                    category.PayItemsList = GetCategoryPayItems(category.Description, xDocument2, Convert.ToInt32(element.start), Convert.ToInt32(element.end));
                    categorizedPayItemsList.Add(category);
                }
            } catch(Exception ex) {
                MessageBox.Show("Unable to get Categorized Pay Items!\n\nMessage: " + ex.Message, "GetCategorizedPayItemsList", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return categorizedPayItemsList;
        }
        /// <summary>
        /// Selects PayItem elements whose id prefix lies in the inclusive range start..end. For
        /// example, with range 100–199, an id starting "0120" parses to 120 and is included.
        /// </summary>
        private static List<PayItemDisplayData> GetCategoryPayItems(string categoryDesc, XDocument doc, int start, int end) {
            List<PayItemDisplayData> payItemsList = new List<PayItemDisplayData>();
            try {
                // An id shorter than four characters, or with a non-numeric prefix, throws.
                // Because the query is lazy, this happens mid-loop, so items already added are
                // returned.
                var query = from item in doc.Descendants("PayItem")
                            where Convert.ToInt32(item.Element("PayItemID").Element("ID").Value.Substring(0, 4)) >= start &&
                            Convert.ToInt32(item.Element("PayItemID").Element("ID").Value.Substring(0, 4)) <= end
                            select item;

                foreach (var item in query.Select(item => new {
                    payItemId = item.Element("PayItemID").Element("ID").Value,
                    payItemDescription = item.Element("PayItemDescription").Value,
                    unitOfMeasure = item.Element("UnitOfMeasure").Attribute("units").Value,
                    computeMethod = item.Element("ComputeMethod").Value,
                })) {
                    // Values are copied as written; unlike LoadPayItemData, unit and compute
                    // method are not upper-cased.
                    PayItemDisplayData payItemData = new PayItemDisplayData {
                        PayItemId = item.payItemId,
                        Description = item.payItemDescription,
                        UnitOfMeasure = item.unitOfMeasure,
                        ComputeMethod = item.computeMethod
                    };
                    payItemsList.Add(payItemData);
                }
            } catch (Exception e) {
                MessageBox.Show("Unable to get Pay Items for specified Category!" + "\n\nCategory: " + categoryDesc + "\n\nPay Item Range: " + start + " to " + end + "\n\nError Message: " + e.Message, "GetCategoryPayItems", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return payItemsList;
        }
    }
}
