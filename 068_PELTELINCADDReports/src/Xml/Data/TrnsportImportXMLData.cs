/*
 * Builds an aecXML infrastructure import document from parsed export data and summary-table total
 * rows, then writes it out as XML. LoadTrnsportImportXMLData copies project name, number,
 * description, unit system and spec book version from the export and adds a fixed project
 * Location. It turns each export group into a PayItemGroup and each total row into a PayItem with
 * its unit, lump-sum flag and a zero-priced design-estimate quantity, then sorts the pay items by
 * id. SerializeTrnsportImportXML writes the result with inf and aec prefixes; the other classes
 * only shape elements and attributes through serializer attributes.
 */
using PELTELIN.CADD.Reports.Data;
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Reports.Xml.Data
{
    [XmlRootAttribute("InfrastructureProject", Namespace = "http://www.aecxml.org/schemas/infra/v33-20020509")]
    public class TrnsportImportXmlData
    {
        [XmlElement("ProjectOverview", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public ProjectOverview ProjectOverview { get; set; }

        [XmlElement("Location", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public Location Location { get; set; }

        [XmlElement("PayItemGroup", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public PayItemGroup[] PayItemGroup { get; set; }

        [XmlElement("PayItem", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public PayItem[] PayItem { get; set; }

        /// <summary>
        /// Builds the document in memory only. The export's Overview and Group must be non-null,
        /// since both are read without checks; an empty summary list gives an empty PayItem array.
        /// </summary>
        public static TrnsportImportXmlData LoadTrnsportImportXMLData(TrnsportExportXmlData trnsportExportXMLData, List<SummaryTableData> summaryTableDataTotalRows)
        {
            TrnsportImportXmlData trnsportImportXMLData = new TrnsportImportXmlData();
            List<PayItemGroup> trnsportImportPayItemGroups = new List<PayItemGroup>();
            List<PayItem> trnsportImportPayItems = new List<PayItem>();
            // The export reads these three values from the aec namespace; the import writes them
            // as unqualified elements.
            ProjectOverview trnsportImportProjectOverview = new ProjectOverview { ProjectName = trnsportExportXMLData.Overview.Name, ProjectNumber = trnsportExportXMLData.Overview.Number, Description = trnsportExportXMLData.Overview.Desc };
            trnsportImportXMLData.ProjectOverview = trnsportImportProjectOverview;

            trnsportImportXMLData.DefaultUnitSystem = trnsportExportXMLData.Unit;
            trnsportImportXMLData.SpecBookVersion = trnsportExportXMLData.Version;

            // Minimum and maximum use the ReferencePost scheme and the center uses
            // LatitudeLongitude. Their coordinate values are never set, so they serialize as empty
            // elements.
            MinimumCoordinate trnsportImportLocationMinimumCoordinate = new MinimumCoordinate { CoordinateScheme = "ReferencePost" };
            CenterCoordinate trnsportImportLocationCenterCoordinate = new CenterCoordinate { CoordinateScheme = "LatitudeLongitude" };
            MaximumCoordinate trnsportImportLocationMaximumCoordinate = new MaximumCoordinate { CoordinateScheme = "ReferencePost" };

            Location trnsportImportLocation = new Location { LocationId = "Project", MinimumCoordinate = trnsportImportLocationMinimumCoordinate, CenterCoordinate = trnsportImportLocationCenterCoordinate, MaximumCoordinate = trnsportImportLocationMaximumCoordinate };
            trnsportImportXMLData.Location = trnsportImportLocation;

            // Creates one PayItemGroup per export group, in export order, copying its id and
            // description.
            foreach (Group texportGroup in trnsportExportXMLData.Group) // Load Trnsport Import Pay Item Groups
            {
                PayItemGroup trnsportImportPayItemGroup = new PayItemGroup { GroupId = texportGroup.Id, Description = texportGroup.Desc };
                trnsportImportPayItemGroups.Add(trnsportImportPayItemGroup);
            }
            trnsportImportXMLData.PayItemGroup = trnsportImportPayItemGroups.ToArray();

            // Each total row becomes one pay item; rows that share a pay item number are not
            // merged.
            foreach (SummaryTableData summaryTableDataRow in summaryTableDataTotalRows) // Load Trnsport Import Pay Items - Total Rows from Summary Sheet
            {
                PayItem trnsportImportPayItem = new PayItem();
                PayItemId trnsportImportPayItemId = new PayItemId { Id = summaryTableDataRow.PayItemNumber };
                trnsportImportPayItem.PayItemId = trnsportImportPayItemId;

                trnsportImportPayItem.PayItemDescription = summaryTableDataRow.PayItemDescription;
                trnsportImportPayItem.GroupId = summaryTableDataRow.GroupId;
                trnsportImportPayItem.SpecBookVersion = trnsportExportXMLData.Version;

                UnitOfMeasure trnsportImportUnitOfMeasure = new UnitOfMeasure();
                // If set, use SecondaryQuantityUnit as a pay items unit of measure if set
                if (!string.IsNullOrWhiteSpace(summaryTableDataRow.SecondaryQuantityUnit))
                {
                    trnsportImportUnitOfMeasure.Units = summaryTableDataRow.SecondaryQuantityUnit;
                }
                else
                {
                    trnsportImportUnitOfMeasure.Units = summaryTableDataRow.UnitOfMeasure;
                }
                trnsportImportPayItem.UnitOfMeasure = trnsportImportUnitOfMeasure;
                // Check for Lump Sum Unit of Measure "LS"
                if (summaryTableDataRow.UnitOfMeasure == "LS")
                {
                    // Lump sum is judged from the primary UnitOfMeasure by an exact,
                    // case-sensitive match, even when the secondary unit was written as the unit.
                    // For example, primary LS with secondary EA gives units EA and LumpSum true.
                    trnsportImportPayItem.LumpSum = "true";
                }
                else
                {
                    trnsportImportPayItem.LumpSum = "false";
                }

                // A fixed string, not taken from the summary row.
                trnsportImportPayItem.SupplementalDescriptionRequired = "false";

                Cost trnsportImportCost = new Cost();
                trnsportImportCost.CostType = "DesignEstimate";
                // Every pay item gets a DesignEstimate cost with unit price 0.0; only the quantity
                // varies.
                trnsportImportCost.UnitPrice = "0.0";
                // If SecondaryQuantityUnit, use this quantity for total - otherwise, use area (or length) measurement in the pay item unit of measure
                if (!string.IsNullOrWhiteSpace(summaryTableDataRow.SecondaryQuantityUnit))
                {
                    // Decimal places come from ExcelUtilities.GetNumDecimalPlaces for the same
                    // unit the item is written with. A total that fails to parse stays 0, giving
                    // 0.00 when two places apply, and 12.3456 with two places becomes 12.35.
                    // Parsing and formatting both follow the current culture.
                    int numDecimalPlaces = ExcelUtilities.GetNumDecimalPlaces(summaryTableDataRow.SecondaryQuantityUnit);
                    double.TryParse(summaryTableDataRow.SecondaryQuantityTotal, out double total);
                    trnsportImportCost.Quantity = Math.Round(total, numDecimalPlaces).ToString($"F{numDecimalPlaces}");
                }
                else
                {
                    // Applies the same rounding to TotalQuantityP, with the number of places
                    // chosen by the primary unit.
                    int numDecimalPlaces = ExcelUtilities.GetNumDecimalPlaces(summaryTableDataRow.UnitOfMeasure);
                    double.TryParse(summaryTableDataRow.TotalQuantityP, out double total);
                    trnsportImportCost.Quantity = Math.Round(total, numDecimalPlaces).ToString($"F{numDecimalPlaces}");
                }
                trnsportImportPayItem.Cost = trnsportImportCost;

                trnsportImportPayItems.Add(trnsportImportPayItem);
            }
            // List.Sort uses PayItem's IComparable implementation, so items are ordered by pay
            // item id. The sort is not stable, so items with equal ids may end up in any order.
            trnsportImportPayItems.Sort();
            trnsportImportXMLData.PayItem = trnsportImportPayItems.ToArray();

            return trnsportImportXMLData;
        }

        /// <summary>
        /// Overwrites any existing file at the path, using StreamWriter's default UTF-8 encoding.
        /// The inf prefix maps to the root namespace and aec to the COS namespace.
        /// </summary>
        public static void SerializeTrnsportImportXML(TrnsportImportXmlData trnsportImportXMLData, string trnsportImportXmlFilePath)
        {
            // Add XmlSerializerNamespaces to write file correctly, without it the output file is slightly off
            XmlSerializerNamespaces ns = new XmlSerializerNamespaces();
            ns.Add("inf", "http://www.aecxml.org/schemas/infra/v33-20020509");
            ns.Add("aec", "http://www.aecxml.org/schemas/COS/v90b-20001002");
            XmlSerializer serializer = new XmlSerializer(typeof(TrnsportImportXmlData));
            using (StreamWriter writer = new StreamWriter(trnsportImportXmlFilePath))
            {
                serializer.Serialize(writer, trnsportImportXMLData, ns);
            }
        }

        /// <summary>
        /// A public field serialized as the xsi:schemaLocation attribute on the root element; it
        /// keeps this fixed value unless a caller replaces it.
        /// </summary>
        [XmlAttribute("schemaLocation", Namespace = "http://www.w3.org/2001/XMLSchema-instance")]
        public string XsiSchemaLocation = "http://www.aecxml.org/schemas/infra aecXML_infra_v33.xsd";

        /// <summary>
        /// The loader copies this from the export's Unit.
        /// </summary>
        [XmlElement("DefaultUnitSystem", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string DefaultUnitSystem { get; set; } = "";

        [XmlElement("SpecBookVersion", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SpecBookVersion { get; set; } = "";
    }

    public class ProjectOverview
    {
        [XmlElement("ProjectName", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string ProjectName { get; set; } = "";

        [XmlElement("ProjectNumber", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string ProjectNumber { get; set; } = "";

        [XmlElement("Description", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Description { get; set; } = "";
    }

    /// <summary>
    /// The loader sets locationId to Project and fills all three coordinate children.
    /// </summary>
    public class Location
    {
        [XmlElement("MinimumCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public MinimumCoordinate MinimumCoordinate { get; set; }

        [XmlElement("CenterCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public CenterCoordinate CenterCoordinate { get; set; }

        [XmlElement("MaximumCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public MaximumCoordinate MaximumCoordinate { get; set; }

        [XmlAttribute("locationId", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string LocationId { get; set; } = "";

    }

    /// <summary>
    /// The minimum, center and maximum coordinate classes share one shape: the scheme as an
    /// attribute and two coordinate strings as child elements.
    /// </summary>
    public class MinimumCoordinate
    {
        [XmlAttribute("coordinateScheme", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CoordinateScheme { get; set; } = "";

        [XmlElement("FirstCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FirstCoordinate { get; set; } = "";

        [XmlElement("SecondCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SecondCoordinate { get; set; } = "";
    }

    public class CenterCoordinate
    {
        [XmlAttribute("coordinateScheme", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CoordinateScheme { get; set; } = "";

        [XmlElement("FirstCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FirstCoordinate { get; set; } = "";

        [XmlElement("SecondCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SecondCoordinate { get; set; } = "";
    }

    public class MaximumCoordinate
    {
        [XmlAttribute("coordinateScheme", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CoordinateScheme { get; set; } = "";

        [XmlElement("FirstCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string FirstCoordinate { get; set; } = "";

        [XmlElement("SecondCoordinate", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SecondCoordinate { get; set; } = "";
    }

    /// <summary>
    /// Written with groupId as an attribute and Description as a child element.
    /// </summary>
    public class PayItemGroup
    {
        [XmlAttribute("groupId", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string GroupId { get; set; } = "";

        [XmlElement("Description", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Description { get; set; } = "";
    }

    public class PayItem : IComparable<PayItem>
    {
        /// <summary>
        /// Serializes as a PayItemID element wrapping an ID child.
        /// </summary>
        [XmlElement("PayItemID", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public PayItemId PayItemId { get; set; }

        [XmlElement("PayItemDescription", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string PayItemDescription { get; set; } = "";

        [XmlElement("UnitOfMeasure", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public UnitOfMeasure UnitOfMeasure { get; set; }

        /// <summary>
        /// Serialized as text; the loader writes the string true or false.
        /// </summary>
        [XmlElement("LumpSum", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string LumpSum { get; set; } = "";

        [XmlElement("Cost", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public Cost Cost { get; set; }

        [XmlElement("SupplementalDescriptionRequired", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SupplementalDescriptionRequired { get; set; } = "";

        [XmlElement("GroupId", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string GroupId { get; set; } = "";

        [XmlElement("SpecBookVersion", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string SpecBookVersion { get; set; } = "";

        /// <summary>
        /// Orders items by pay item id with culture-sensitive string.CompareTo. Both items need a
        /// non-null PayItemId, and this item needs a non-null Id. Because it is implemented
        /// explicitly, it is reached through List.Sort or the interface rather than by a direct
        /// call.
        /// </summary>
        int IComparable<PayItem>.CompareTo(PayItem other)
        {
            return this.PayItemId.Id.CompareTo(other.PayItemId.Id);
        }
    }

    public class PayItemId
    {
        [XmlElement("ID", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Id { get; set; } = "";
    }

    public class UnitOfMeasure
    {
        /// <summary>
        /// Written as a units attribute on the UnitOfMeasure element.
        /// </summary>
        [XmlAttribute("units", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Units { get; set; } = "";
    }

    public class Cost
    {
        /// <summary>
        /// costType is an attribute, while UnitPrice and Quantity are child elements that hold
        /// preformatted text.
        /// </summary>
        [XmlAttribute("costType", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string CostType { get; set; } = "";

        [XmlElement("UnitPrice", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string UnitPrice { get; set; } = "";

        [XmlElement("Quantity", Form = System.Xml.Schema.XmlSchemaForm.Unqualified)]
        public string Quantity { get; set; } = "";
    }
}
