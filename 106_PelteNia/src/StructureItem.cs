/*
 * Holds one structure's data, which CatalogCategory.GetCatalogInfo fills in from the catalog;
 * found records whether any category matched.
 */
namespace PelteNia
{
    class StructureItem
    {
        public string name { get; set; }
        public string alignment { get; set; }
        public string station { get; set; }
        public bool side { get; set; }
        public string description { get; set; }
        public string partDescription { get; set; }
        public string partSizeName { get; set; }
        public bool end { get; set; }
        public string barrels { get; set; }
        /// <summary>
        /// The numeric lb, sy and cy values are separate from the lbType, syType and cyType strings
        /// that the catalog lookup writes.
        /// </summary>
        public double lb { get; set; }
        public double sy { get; set; }
        public double cy { get; set; }
        public string lbType { get; set; }
        public string syType { get; set; }
        public string cyType { get; set; }
        public string header { get; set; }
        public string secondary { get; set; }
        public string tertiary { get; set; }
        public bool found { get; set; }

        public StructureItem()
        {
            name = "";
            alignment = "";
            station = "";
            side = false;
            description = "";
            partDescription = "";
            partSizeName = "";
            // end starts true, and a match on a filter category sets it to false.
            end = true;
            barrels = "";
            lb = 0;
            sy = 0;
            cy = 0;
            lbType = "";
            syType = "";
            cyType = "";
            header = "";
            secondary = "";
            tertiary = "";
            found = false;
        }
    }
}
