/*
 * Builds an InfrastructureProject import XML from an exported project file and summary-table
 * totals, then writes it out. LoadTrnsportImportXMLData copies the overview, unit system and spec
 * book version from the deserialized export data and adds a fixed project location. It carries
 * each exported group over as a PayItemGroup and turns each total row into a PayItem with a
 * design-estimate cost. The pay items are sorted by ID before being stored, and
 * SerializeTrnsportImportXML then writes the finished object graph to a file with fixed namespace
 * prefixes. The classes below only describe the element and attribute layout that XmlSerializer
 * produces.
 */
using System.Xml.Schema;
using System.Xml.Serialization;
using PELTELIN.CADD.Reports.Core.Report_Data_Classes;
using PELTELIN.CADD.Reports.Core.Utilities;

namespace PELTELIN.CADD.Reports.Core.XML_Data_Classes
{
    [XmlRoot("InfrastructureProject", Namespace = "http://www.aecxml.org/schemas/infra/v33-20020509")]
    public class TrnsportImportXMLData
    {
        /// <summary>
        /// This is a public field rather than a property, but XmlSerializer still writes it, so
        /// every file written carries this xsi:schemaLocation attribute on the root.
        /// </summary>
        [XmlAttribute("schemaLocation", Namespace = "http://www.w3.org/2001/XMLSchema-instance")]
        public string XsiSchemaLocation = "http://www.aecxml.org/schemas/infra aecXML_infra_v33.xsd";
        [XmlElement("ProjectOverview", Form = XmlSchemaForm.Unqualified)]
        public ProjectOverview ProjectOverview { get; set; }
        [XmlElement("DefaultUnitSystem", Form = XmlSchemaForm.Unqualified)]
        public string DefaultUnitSystem { get; set; } = "";
        [XmlElement("SpecBookVersion", Form = XmlSchemaForm.Unqualified)]
        public string SpecBookVersion { get; set; } = "";

        [XmlElement("Location", Form = XmlSchemaForm.Unqualified)]
        public Location Location { get; set; }
        [XmlElement("PayItemGroup", Form = XmlSchemaForm.Unqualified)]
        public PayItemGroup[] PayItemGroup { get; set; }
        [XmlElement("PayItem", Form = XmlSchemaForm.Unqualified)]
        public PayItem[] PayItem { get; set; }

        /// <summary>
        /// The export data's Overview and Group are read without checks, so both must be set. An
        /// empty summaryTableDataTotalRows list yields an empty PayItem array, not null.
        /// </summary>
        public static TrnsportImportXMLData LoadTrnsportImportXMLData(TrnsportExportXMLData trnsportExportXMLData, List<SummaryTableData> summaryTableDataTotalRows)
        {
            var trnsportImportXMLData = new TrnsportImportXMLData();
            var payItemGroupList = new List<PayItemGroup>();
            var payItemList = new List<PayItem>();

            var projectOverview = new ProjectOverview { ProjectName = trnsportExportXMLData.Overview.Name, ProjectNumber = trnsportExportXMLData.Overview.Number, Description = trnsportExportXMLData.Overview.Desc };
            trnsportImportXMLData.ProjectOverview = projectOverview;
            trnsportImportXMLData.DefaultUnitSystem = trnsportExportXMLData.Unit;
            trnsportImportXMLData.SpecBookVersion = trnsportExportXMLData.Version;

            // The location always covers the whole project with fixed coordinate schemes, and its
            // coordinate values are left as empty strings.
            MinimumCoordinate minCoord = new MinimumCoordinate { CoordinateScheme = "ReferencePost"};
            CenterCoordinate cenCoord = new CenterCoordinate { CoordinateScheme = "LatitudeLongitude"};
            MaximumCoordinate maxCoord = new MaximumCoordinate { CoordinateScheme = "ReferencePost"};
            Location location = new Location { LocationId = "Project", MinimumCoordinate = minCoord, CenterCoordinate = cenCoord, MaximumCoordinate = maxCoord };
            trnsportImportXMLData.Location = location;

            // Groups are copied one to one in export order, with their IDs and descriptions
            // unchanged.
            foreach (var group in trnsportExportXMLData.Group)
            {
                var payItemGroup = new PayItemGroup { GroupId = group.Id, Description = group.Desc };
                payItemGroupList.Add(payItemGroup);
            }
            trnsportImportXMLData.PayItemGroup = payItemGroupList.ToArray();

            // Each total row becomes one PayItem, and its spec book version comes from the export
            // data, not from the row.
            foreach (var datarow in summaryTableDataTotalRows)
            {
                var payItem = new PayItem();

                var payItemId = new PayItemId { Id = datarow.PayItemNumber };
                payItem.PayItemId = payItemId;
                payItem.PayItemDescription = datarow.PayItemDescription;
                payItem.GroupId = datarow.GroupId;
                payItem.SpecBookVersion = trnsportExportXMLData.Version;

                UnitOfMeasure uom = new UnitOfMeasure();
                // A non-blank secondary unit takes precedence over the primary unit of measure.
                // The same test below picks the quantity, so the unit and quantity written always
                // come from the same pair.
                if (!string.IsNullOrWhiteSpace(datarow.SecondaryQuantityUnit))
                {
                    uom.Units = datarow.SecondaryQuantityUnit!;
                }
                else
                {
                    uom.Units = datarow.UnitOfMeasure;
                }
                payItem.UnitOfMeasure = uom;

                // Lump sum is judged on the primary unit only, by an exact case-sensitive match. A
                // row with unit "LS" and a secondary unit therefore still gets LumpSum true while
                // showing the secondary unit.
                if (datarow.UnitOfMeasure == "LS")
                {
                    payItem.LumpSum = "true";
                }
                else
                {
                    payItem.LumpSum = "false";
                }
                payItem.SupplementalDescriptionRequired = "false";

                // Unit price is always written as 0.0, so only the quantity carries data from the
                // row.
                Cost cost = new Cost();
                cost.CostType = "DesignEstimate";
                cost.UnitPrice = "0.0";

                // If the quantity text fails to parse under the current culture, qty stays 0 and
                // is written as zero instead of raising an error. For example, with 2 decimal
                // places for the unit, "12.347" rounds to 12.35 and is written as "12.35", while
                // unparseable text becomes "0.00".
                if (!string.IsNullOrWhiteSpace(datarow.SecondaryQuantityUnit))
                {
                    int numdecs = ExcelUtilities.GetNumDecimalPlaces(datarow.SecondaryQuantityUnit!);
                    double.TryParse(datarow.SecondaryQuantityTotal, out double qty);

                    cost.Quantity = (Math.Round(qty, numdecs)).ToString($"F{numdecs}");
                }
                else
                {
                    int numdecs = ExcelUtilities.GetNumDecimalPlaces(datarow.UnitOfMeasure);
                    double.TryParse(datarow.TotalQuantityP, out double qty);

                    cost.Quantity = (Math.Round(qty, numdecs)).ToString($"F{numdecs}");
                }
                payItem.Cost = cost;
                payItemList.Add(payItem);
            }

            // Sorts with PayItem's CompareTo, which compares ID strings with the default
            // culture-aware string comparison, not numerically, so "100" sorts before "20".
            // List.Sort is not stable, so items with equal IDs may change order.
            payItemList.Sort();
            trnsportImportXMLData.PayItem = payItemList.ToArray();

            return trnsportImportXMLData;
        }
        /// <summary>
        /// Declares the inf and aec prefixes, so the root is written as inf:InfrastructureProject.
        /// StreamWriter creates the file or overwrites an existing one, and the using block flushes
        /// and closes it.
        /// </summary>
        public static void SerializeTrnsportImportXML(TrnsportImportXMLData trnsportImportXMLData, string trnsportImportXmlFilePath)
        {
            var ns = new XmlSerializerNamespaces();
            ns.Add("inf", "http://www.aecxml.org/schemas/infra/v33-20020509");
            ns.Add("aec", "http://www.aecxml.org/schemas/COS/v90b-20001002");
            var xmlSer = new XmlSerializer(typeof(TrnsportImportXMLData));
            using (var writer = new StreamWriter(trnsportImportXmlFilePath))
            {
                xmlSer.Serialize(writer, trnsportImportXMLData, ns);
            }

        }
    }
    /// <summary>
    /// Unlike the export Overview, whose fields are read from the COS namespace, these fields are
    /// written unqualified.
    /// </summary>
    public class ProjectOverview
    {
        [XmlElement("ProjectName", Form = XmlSchemaForm.Unqualified)]
        public string ProjectName { get; set; } = "";
        [XmlElement("ProjectNumber", Form = XmlSchemaForm.Unqualified)]

        public string ProjectNumber { get; set; } = "";
        [XmlElement("Description", Form = XmlSchemaForm.Unqualified)]
        public string Description { get; set; } = "";
    }
    /// <summary>
    /// The three coordinate classes share one shape and differ only in the element name they are
    /// written under. Each carries a coordinateScheme attribute and two coordinate elements as
    /// strings.
    /// </summary>
    public class Location
    {
        [XmlAttribute("locationId", Form = XmlSchemaForm.Unqualified)]
        public string LocationId { get; set; } = "";
        [XmlElement("MinimumCoordinate", Form = XmlSchemaForm.Unqualified)]
        public MinimumCoordinate MinimumCoordinate { get; set; }
        [XmlElement("CenterCoordinate", Form = XmlSchemaForm.Unqualified)]
        public CenterCoordinate CenterCoordinate { get; set; }
        [XmlElement("MaximumCoordinate", Form = XmlSchemaForm.Unqualified)]
        public MaximumCoordinate MaximumCoordinate { get; set; }
    }

    public class MinimumCoordinate
    {
        [XmlAttribute("coordinateScheme", Form = XmlSchemaForm.Unqualified)]
        public string CoordinateScheme { get; set; } = "";
        [XmlElement("FirstCoordinate", Form = XmlSchemaForm.Unqualified)]
        public string FirstCoordinate { get; set; } = "";
        [XmlElement("SecondCoordinate", Form = XmlSchemaForm.Unqualified)]
        public string SecondCoordinate { get; set; } = "";

    }
    public class CenterCoordinate
    {
        [XmlAttribute("coordinateScheme", Form = XmlSchemaForm.Unqualified)]
        public string CoordinateScheme { get; set; } = "";
        [XmlElement("FirstCoordinate", Form = XmlSchemaForm.Unqualified)]
        public string FirstCoordinate { get; set; } = "";
        [XmlElement("SecondCoordinate", Form = XmlSchemaForm.Unqualified)]
        public string SecondCoordinate { get; set; } = "";
    }
    public class MaximumCoordinate
    {
        [XmlAttribute("coordinateScheme", Form = XmlSchemaForm.Unqualified)]
        public string CoordinateScheme { get; set; } = "";
        [XmlElement("FirstCoordinate", Form = XmlSchemaForm.Unqualified)]
        public string FirstCoordinate { get; set; } = "";
        [XmlElement("SecondCoordinate", Form = XmlSchemaForm.Unqualified)]
        public string SecondCoordinate { get; set; } = "";
    }
    public class PayItemGroup
    {
        [XmlAttribute("groupId", Form = XmlSchemaForm.Unqualified)]
        public string GroupId { get; set; } = "";
        [XmlElement("Description", Form = XmlSchemaForm.Unqualified)]
        public string Description { get; set; } = "";
    }
    public class PayItem : IComparable<PayItem>
    {
        [XmlElement("PayItemID", Form = XmlSchemaForm.Unqualified)]
        public PayItemId PayItemId { get; set; }
        [XmlElement("SpecBookVersion", Form = XmlSchemaForm.Unqualified)]
        public string SpecBookVersion { get; set; } = "";

        [XmlElement("PayItemDescription", Form = XmlSchemaForm.Unqualified)]
        public string PayItemDescription { get; set; } = "";
        [XmlElement("UnitOfMeasure", Form = XmlSchemaForm.Unqualified)]
        public UnitOfMeasure UnitOfMeasure { get; set; }
        [XmlElement("LumpSum", Form = XmlSchemaForm.Unqualified)]
        public string LumpSum { get; set; } = "";
        [XmlElement("SupplementalDescriptionRequired", Form = XmlSchemaForm.Unqualified)]
        public string SupplementalDescriptionRequired { get; set; } = "";
        [XmlElement("GroupId", Form = XmlSchemaForm.Unqualified)]
        public string GroupId { get; set; } = "";
        [XmlElement("Cost", Form = XmlSchemaForm.Unqualified)]
        public Cost Cost { get; set; }

        /// <summary>
        /// This explicit implementation is what List.Sort uses, and it orders items by their
        /// PayItemId.Id text. Both items need a PayItemId set, as every item built in
        /// LoadTrnsportImportXMLData has.
        /// </summary>
        int IComparable<PayItem>.CompareTo(PayItem? other) => this.PayItemId.Id.CompareTo(other!.PayItemId.Id);
    }
    public class PayItemId
    {
        [XmlElement("ID", Form = XmlSchemaForm.Unqualified)]
        public string Id { get; set; } = "";
    }

    public class UnitOfMeasure
    {
        [XmlAttribute("units", Form = XmlSchemaForm.Unqualified)]
        public string Units { get; set; } = "";
    }
    /// <summary>
    /// costType is an attribute while UnitPrice and Quantity are child elements, and all three are
    /// held as preformatted strings.
    /// </summary>
    public class Cost
    {
        [XmlAttribute("costType", Form = XmlSchemaForm.Unqualified)]
        public string CostType { get; set; } = "";
        [XmlElement("UnitPrice", Form = XmlSchemaForm.Unqualified)]
        public string UnitPrice { get; set; } = "";
        [XmlElement("Quantity", Form = XmlSchemaForm.Unqualified)]
        public string Quantity { get; set; } = "";
    }
}
