/*
 * Groups pay items from one XML file under categories read from another. Each category's start and
 * end attributes set an inclusive numeric range. Every PayItem whose ID begins with four digits
 * inside that range is copied into the category, so with overlapping ranges an item appears in
 * each matching category.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace PELTELIN.CADD.Common.Xml.Data
{
    public class PayItemXmlDataLoader
    {
        public static List<FloridaCategoriesData> GetCategorizedPayItems(string floridaCategoriesFilePath, string aecMergeFilePath)
        {
            List<FloridaCategoriesData> floridaCategoriesDataList = new List<FloridaCategoriesData>();
            XDocument d = XDocument.Load(floridaCategoriesFilePath);
            // The query is lazy and runs once, in the foreach below. A missing attribute makes
            // Attribute return null, and reading its Value then throws NullReferenceException.
            IEnumerable<FloridaCategoriesData> floridaCategoriesDataInfo =
    from item in d.Descendants("categories").Descendants("category")
    select new FloridaCategoriesData
    {
        Type = item.Attribute("type").Value,
        Start = item.Attribute("start").Value,
        End = item.Attribute("end").Value,
        Title = item.Attribute("title").Value,
        Description = item.Attribute("description").Value
    };
            XDocument doc = XDocument.Load(aecMergeFilePath);
            foreach (var floridaCategoriesData in floridaCategoriesDataInfo)
            {
                // Start and End must parse as integers, or Convert.ToInt32 throws FormatException.
                // The merge document is loaded once and searched again for each category.
                floridaCategoriesData.PayItemsList = GetCategoryPayItems(doc, Convert.ToInt32(floridaCategoriesData.Start), Convert.ToInt32(floridaCategoriesData.End), floridaCategoriesData.Description);
                floridaCategoriesDataList.Add(floridaCategoriesData);
            }
            return floridaCategoriesDataList;
        }
        static List<CategoryPayItemData> GetCategoryPayItems(XDocument doc, int start, int end, string categoryDesc)
        {
            List<CategoryPayItemData> payItemsInfo = new List<CategoryPayItemData>();
            // For example, ID "0101-1" yields "0101", which converts to 101 and so falls in a
            // category spanning 100 to 199. An ID shorter than four characters makes Substring
            // throw.
            IEnumerable<CategoryPayItemData> categoryPayItems =
from item in doc.Descendants("PayItem").
    Where(item => Convert.ToInt32(item.Element("PayItemID").Element("ID").Value.Substring(0, 4)) >= start
                    & Convert.ToInt32(item.Element("PayItemID").Element("ID").Value.Substring(0, 4)) <= end)
select new CategoryPayItemData
{
    PayItemId = item.Element("PayItemID").Element("ID").Value,
    Description = item.Element("PayItemDescription").Value,
    UnitOfMeasure = item.Element("UnitOfMeasure").Attribute("units").Value,
    ComputeMethod = item.Element("ComputeMethod").Value,
    ComputeMethod3D = item.Element("ComputeMethod3D").Value
};

            foreach (var categoryPayItem in categoryPayItems)
            {
                payItemsInfo.Add(categoryPayItem);
            }
            return payItemsInfo;
        }
    }
}
