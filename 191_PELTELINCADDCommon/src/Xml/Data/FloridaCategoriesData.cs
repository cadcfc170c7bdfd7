/*
 * Plain holders with no XML mapping that PayItemXmlDataLoader fills. A category keeps its start
 * and end range as text, together with the pay items that fall within it.
 */
using System;
using System.Collections.Generic;

namespace PELTELIN.CADD.Common.Xml.Data
{
    public class FloridaCategoriesData
    {
        public string Type { get; set; }
        public string Start { get; set; }
        public string End { get; set; }
        public string Title { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// Stays null until the loader assigns the matching pay items.
        /// </summary>
        public List<CategoryPayItemData> PayItemsList { get; set; }
    }
    public class CategoryPayItemData
    {
        public string PayItemId { get; set; }
        public string Description { get; set; }
        public string UnitOfMeasure { get; set; }
        public string ComputeMethod { get; set; }
        public string ComputeMethod3D { get; set; }
    }
}
