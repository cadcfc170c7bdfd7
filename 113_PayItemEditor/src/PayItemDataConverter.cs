using System.Collections.Generic;
using System.Linq;
using PELTELIN.CADD.Common.Xml;

namespace PayItemEditor
{
    /// <summary>Turns the pay items of an AECMERGE-format file into the editor's grid rows and back.</summary>
    public static class PayItemDataConverter
    {
        public static List<PayItemDisplayData> ConvertAecmergeXmlDataToPayItemDisplayData(AecmergeXmlData aecmergeXmlData)
        {
            return aecmergeXmlData.PayItems.Select(payItem => new PayItemDisplayData
            {
                PayItemId = payItem.PayItemID.ID,
                PayItemDescription = payItem.PayItemDescription,
                GroupId = payItem.GroupId,
                UnitOfMeasure = payItem.UnitOfMeasure.Units,
                ComputeMethod = payItem.ComputeMethod,
                ComputeMethod3D = payItem.ComputeMethod3D,
                ComputeMethodDescription = payItem.ComputeMethodDescription
            }).ToList();
        }

        public static AecmergeXmlData ConvertPayItemDisplayDataToAecmergeXmlData(List<PayItemDisplayData> payItemDisplayDataList)
        {
            AecmergeXmlData aecmergeXmlData = new AecmergeXmlData();
            foreach (PayItemDisplayData payItemDisplayData in payItemDisplayDataList)
            {
                PayItemData payItem = new PayItemData
                {
                    GroupId = payItemDisplayData.GroupId,
                    PayItemDescription = payItemDisplayData.PayItemDescription,
                    ComputeMethod = payItemDisplayData.ComputeMethod,
                    ComputeMethod3D = payItemDisplayData.ComputeMethod3D,
                    ComputeMethodDescription = payItemDisplayData.ComputeMethodDescription
                };
                payItem.PayItemID.ID = payItemDisplayData.PayItemId;
                payItem.UnitOfMeasure.Units = payItemDisplayData.UnitOfMeasure;
                aecmergeXmlData.PayItems.Add(payItem);
            }
            return aecmergeXmlData;
        }
    }
}
