/*
 * Looks up pay items in the merge XML file, either to fill a takeoff object's pay item list from
 * its extended data or to build a categorized list for display. LoadPayItemData matches each
 * numeric pay item id from the object's string entries against PayItem elements and copies type,
 * group, description and compute method details; ids not found go to the shared event message
 * list. GetCategorizedPayItems reads category ranges from a separate categories file and calls
 * GetCategoryPayItems for each range, selecting pay items by the first four digits of their ids.
 * Errors are shown in message boxes rather than thrown.
 */
using PELTELIN.CADD.Common;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace QuantityTakeoffManagerCore
{
    internal class PayItemXmlDataLoader
    {
        /// <summary>
        /// Returns true when an exception stopped the load. Pay items added before the failure stay
        /// in PayItemDataList, and an id missing from the file does not count as an error for this
        /// result.
        /// </summary>
        internal static bool LoadPayItemData(QuantityTakeoffObjectData quantityTakeoffObjectData, string aecMergeFilePath)
        {
            var errorFound = false;
            // Kept outside the try so the error message can name the last pay item id reached,
            // numeric or not.
            var payItemId = "";

            try
            {
                XDocument xDocument;

                // Find all pay items
                foreach (var item in quantityTakeoffObjectData.PayItemXData.EntityPayItemDataList)
                {
                    // Only string entries (group code 1000) are read as pay item ids; entries with
                    // other codes are skipped.
                    if (item.TypeCode.ToString() == "1000")
                    {
                        // The id is padded with spaces to ten characters before both the numeric
                        // test and the exact comparison with each ID element, e.g. "0101 1"
                        // becomes "0101 1" followed by four spaces.
                        var payItemData = new PayItemData
                        {
                            PayItemId = item.Value.ToString().PadRight(10, ' ')
                        };

                        payItemId = payItemData.PayItemId;

                        // Only want numeric pay items
                        if (Utilities.IsNumericPayItemId(payItemData.PayItemId) == false)
                        {
                            continue;
                        }

                        // The file is loaded again for each numeric id; if it is missing, a
                        // FileNotFoundException is raised and handled below.
                        xDocument = XDocument.Load(aecMergeFilePath);
                        // The where clause reads PayItemID/ID on every PayItem, while the select
                        // reads the other elements only for matches. A missing element or units
                        // attribute throws when Any or foreach runs the query, and that ends the
                        // whole load.
                        var matchedPayItems = from item1 in xDocument.Descendants("PayItem")
                                              where item1.Element("PayItemID").Element("ID").Value == payItemData.PayItemId
                                              select new
                                              {
                                                  payItemType = item1.Element("PayItemID").Element("Type").Value,
                                                  groupId = item1.Element("GroupId").Value,
                                                  specBookVersion = item1.Element("SpecBookVersion").Value,
                                                  description = item1.Element("PayItemDescription").Value,
                                                  unitOfMeasure = item1.Element("UnitOfMeasure").Attribute("units").Value,
                                                  computeMethod = item1.Element("ComputeMethod").Value,
                                                  computeMethodDescription = item1.Element("ComputeMethodDescription").Value,
                                                  Adhocs = item1.Element("Adhocs")
                                              };

                        if (matchedPayItems.Any())
                        {
                            // If several PayItem elements share the id, each pass overwrites the
                            // fields, so the last match wins.
                            foreach (var payItem in matchedPayItems)
                            {
                                payItemData.PayItemType = payItem.payItemType;
                                payItemData.GroupId = payItem.groupId;
                                payItemData.SpecBookVersion = payItem.specBookVersion;
                                payItemData.Description = payItem.description;
                                // The unit and compute method are stored uppercased; the other
                                // fields are copied as written.
                                payItemData.ComputeMethodData.UnitOfMeasure = payItem.unitOfMeasure.ToUpper();
                                payItemData.ComputeMethodData.ComputeMethod = payItem.computeMethod.ToUpper();
                                payItemData.ComputeMethodData.ComputeMethodDescription = payItem.computeMethodDescription;

                                // A PayItem without an Adhocs element yields no adhoc values, so
                                // the quantity value and factor are not set here.
                                foreach (XElement w in (payItem.Adhocs != null ? payItem.Adhocs.Elements() : Enumerable.Empty<XElement>()))
                                {
                                    var name = w.Attribute("Name").Value.ToUpper();
                                    var value = w.Attribute("Value").Value;

                                    // An adhoc whose uppercased name equals the unit of measure as
                                    // written in the XML supplies the quantity value, one named QF
                                    // supplies the quantity factor, and any other adhoc is
                                    // ignored.
                                    if (name == payItem.unitOfMeasure)
                                    {
                                        payItemData.ComputeMethodData.QuantityValue = value;
                                    }
                                    else if (name == "QF")
                                    {
                                        payItemData.ComputeMethodData.QuantityFactor = value;
                                    }
                                }
                            }
                        }
                        else
                        {
                            EventViewerData eventViewerData = new EventViewerData(Autodesk.AECC.Interop.Land.AeccEventMessageType.aeccErrorMessage)
                            {
                                Message = "Pay Item \"" + payItemData.PayItemId + "\" Not Found in AECMERGE.xml"
                            };
                            // Unmatched ids are recorded in the shared event message list and left
                            // out of PayItemDataList; this does not set the error result.
                            QuantityTakeoffManager.EventViewerMessageList.Add(eventViewerData);
                            continue;
                        }

                        quantityTakeoffObjectData.PayItemDataList.Add(payItemData);
                    }
                }
            }
            catch (System.IO.FileNotFoundException ex)
            {
                // Both catch blocks show the same message, write the exception to the log file,
                // and set the shared ErrorsFound flag as well as this method's result.
                MessageBox.Show("Unable to load Pay Item data!\n\nMessage: " + ex.Message + "\n\nPay Item Id = " + payItemId, "LoadPayItemData", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Utilities.WriteToLogFile(QuantityTakeoffManager.LogFilePath, "Unable to Load Pay Item Data.", ex);
                QuantityTakeoffManager.ErrorsFound = true;
                errorFound = true;
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Unable to load Pay Item data!\n\nMessage: " + ex.Message + "\n\nPay Item Id = " + payItemId, "LoadPayItemData", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Utilities.WriteToLogFile(QuantityTakeoffManager.LogFilePath, "Unable to Load Pay Item Data.", ex);
                QuantityTakeoffManager.ErrorsFound = true;
                errorFound = true;
            }

            return errorFound;
        }

        /// <summary>
        /// Built once from the local directory value when the type is initialized.
        /// </summary>
        private static readonly string floridaCategoriesFilePath = PELTELIN2026C3DEnvironment.LocalDirectoryReg + @"Data\Pay Item Data\FloridaCategories.XML";

        /// <summary>
        /// Returns one CategoryDisplayData per category element, in file order, with the category
        /// title as its PayItemId. If anything fails, the categories completed so far are returned
        /// after a message box.
        /// </summary>
        internal static List<CategoryDisplayData> GetCategorizedPayItems(string aecMergeFilePath)
        {
            var categorizedPayItemsList = new List<CategoryDisplayData>();

            try
            {
                var floridaCategoriesXDoc = XDocument.Load(floridaCategoriesFilePath);

                var floridaCategoriesXData = from item in floridaCategoriesXDoc.Descendants("categories").Descendants("category")
                                             select new
                                             {
                                                 title = item.Attribute("title").Value,
                                                 description = item.Attribute("description").Value,
                                                 start = item.Attribute("start").Value,
                                                 end = item.Attribute("end").Value
                                             };

                var xDocument = XDocument.Load(aecMergeFilePath);

                foreach (var item in floridaCategoriesXData)
                {
                    CategoryDisplayData categoryDisplayData = new CategoryDisplayData
                    {
                        PayItemId = item.title,
                        Description = item.description
                    };

                    // The start and end attributes must be integer text; a non-numeric value
                    // throws and ends the category loop through the catch below.
                    categoryDisplayData.PayItemsList = GetCategoryPayItems(categoryDisplayData.Description, xDocument, Convert.ToInt32(item.start), Convert.ToInt32(item.end));

                    categorizedPayItemsList.Add(categoryDisplayData);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to get Categorized Pay Items!\n\nMessage: " + ex.Message, "GetCategorizedPayItemsList", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return categorizedPayItemsList;
        }

        /// <summary>
        /// Returns pay items whose first four id characters, read as an integer, fall in the
        /// inclusive range from start to end. For example, start 101 and end 199 include ID "0102
        /// 1", since "0102" gives 102.
        /// </summary>
        private static List<PayItemDisplayData> GetCategoryPayItems(string categoryDesc, XDocument doc, int start, int end)
        {
            var payItemDataList = new List<PayItemDisplayData>();

            try
            {
                // The query runs lazily inside the foreach, so an id shorter than four characters,
                // or with non-digits there, throws partway through and the items already added are
                // still returned.
                var categoryPayItemList = (from item in doc.Descendants("PayItem")
                                           where Convert.ToInt32(item.Element("PayItemID").Element("ID").Value.Substring(0, 4)) >= start &&
                                                 Convert.ToInt32(item.Element("PayItemID").Element("ID").Value.Substring(0, 4)) <= end
                                           select new
                                           {
                                               PayItemId = item.Element("PayItemID").Element("ID").Value,
                                               PayItemDescription = item.Element("PayItemDescription").Value,
                                               UnitOfMeasure = item.Element("UnitOfMeasure").Attribute("units").Value,
                                               ComputeMethod = item.Element("ComputeMethod").Value
                                           });

                foreach (var item in categoryPayItemList)
                {
                    var payItem = new PayItemDisplayData
                    {
                        PayItemId = item.PayItemId,
                        Description = item.PayItemDescription,
                        UnitOfMeasure = item.UnitOfMeasure,
                        ComputeMethod = item.ComputeMethod
                    };

                    payItemDataList.Add(payItem);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("Unable to get Pay Items for specified Category!\n\nCategory: " + categoryDesc + "\n\nPay Item Range: " + start.ToString() + " to " + end.ToString() + "\n\nError Message: " + ex.Message, "GetCategoryPayItems", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

            return payItemDataList;
        }
    }
}
