/*
 * Loads pay items from an XML proposal file, attaches the structures standards that share each
 * item's number, and groups the items by bridge ID. readPayItemFile returns the project ID through
 * its ref parameter and builds one PayItem for each usable ProposalSectionsItems element, giving
 * each an empty standards list. mergeStandardsIntoPayItems depends on that list being present,
 * because it adds matching standards to it in place. CreateBridgePayItemList then groups the
 * merged items under their bridge numbers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace StructuresPayItemStandardBuilder
{
    public class PayItem
    {
        /// <summary>
        /// Compared exactly (case-sensitive, untrimmed) with StructuresStandard.standardPayItem
        /// during the merge.
        /// </summary>
        public string payItemNumber;
        public string payItemDescription;
        /// <summary>
        /// Items built by readPayItemFile always have a non-blank value here, since a missing or
        /// blank BRDGID becomes a placeholder text; it is the grouping key in
        /// CreateBridgePayItemList.
        /// </summary>
        public string payItemBridgeNumber;
        /// <summary>
        /// Must be non-null before mergeStandardsIntoPayItems runs, or its Add throws
        /// NullReferenceException.
        /// </summary>
        public List<StructuresStandard> standardsList;

        //////////////////////////////////////////////////////////////////////////////////////////////////

        public static List<PayItem> readPayItemFile(string filename, ref string projectID)
        {
            List<PayItem> payItemList = new List<PayItem>();
            XElement rootElement = XElement.Load(filename);

            //Read Header Info
            projectID = "Project ID not found";
            var headerInfoRecords =
                from hi in rootElement.Elements("HeaderInfo")
                select hi;
            foreach (XElement headerInfo in headerInfoRecords)
            {
                try
                {
                    projectID = headerInfo.Element("PCN").Value.Trim();
                }
                catch (Exception) { }
            }

            //Read Proposal Pay Items
            var payItemRecords =
                from pi in rootElement.Elements("ProposalSectionsItems")
                select pi;
            // A missing EIITEM or IDESCR child makes .Value throw, and the element is skipped
            // through continue.
            foreach (XElement payItem in payItemRecords)
            {
                string itemNumber;
                try
                {
                    itemNumber = payItem.Element("EIITEM").Value;
                }
                catch (Exception)
                {
                    continue;
                }

                string itemDescription;
                try
                {
                    itemDescription = payItem.Element("IDESCR").Value;
                }
                catch (Exception)
                {
                    continue;
                }

                // Values are not trimmed here, so a whitespace-only number or description still
                // passes.
                if ((itemNumber != "") && (itemDescription != ""))
                {
                    string bridgeID;
                    try
                    {
                        bridgeID = payItem.Element("BRDGID").Value;
                    }
                    catch (Exception)
                    {
                        bridgeID = "No Bridge ID Specified";
                    }

                    PayItem pi = new PayItem();
                    pi.payItemNumber = itemNumber;
                    pi.payItemDescription = itemDescription;
                    // Trim is used only for the blank test; the stored ID keeps its spaces, so "
                    // B1" and "B1" become separate groups.
                    if (bridgeID.Trim() == "")
                        bridgeID = "No Bridge ID Specified";
                    pi.payItemBridgeNumber = bridgeID;
                    pi.standardsList = new List<StructuresStandard>();
                    payItemList.Add(pi);
                }
            }
            return payItemList;
        }

        //////////////////////////////////////////////////////////////////////////////////////////////////

        public static List<PayItem> mergeStandardsIntoPayItems(List<PayItem> payItemList, List<StructuresStandard> standardsList)
        {
            // Each standard whose pay item matches is added to every item with that number, so
            // duplicate items share the same standard objects. The input list is modified and
            // returned rather than copied.
            foreach (PayItem pi in payItemList)
            {
                foreach (StructuresStandard stdlist in standardsList)
                {
                    if (pi.payItemNumber == stdlist.standardPayItem)
                    {
                        pi.standardsList.Add(stdlist);
                    }
                }
            }
            return payItemList;
        }

        //////////////////////////////////////////////////////////////////////////////////////////////////        

        public static SortedDictionary<string, List<PayItem>> CreateBridgePayItemList(List<PayItem> payItemList)
        {
            // Keys are bridge numbers kept in the default string comparer's order. Each value list
            // keeps the items in input order, e.g. items A(B2), C(B1), D(B2) give B1:[C], B2:[A,
            // D].
            SortedDictionary<string, List<PayItem>> bridgePayItemDictionary =
                new SortedDictionary<string, List<PayItem>>();

            foreach (PayItem pItem in payItemList)
            {
                if (bridgePayItemDictionary.ContainsKey(pItem.payItemBridgeNumber))
                {
                    List<PayItem> pItemList = bridgePayItemDictionary[pItem.payItemBridgeNumber];
                    pItemList.Add(pItem);
                }
                else
                {
                    List<PayItem> pItemList = new List<PayItem>();
                    pItemList.Add(pItem);
                    bridgePayItemDictionary.Add(pItem.payItemBridgeNumber, pItemList);
                }
            }
            return bridgePayItemDictionary;
        }
    }
}
