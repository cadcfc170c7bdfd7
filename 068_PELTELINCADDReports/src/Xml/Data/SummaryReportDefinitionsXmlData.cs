/*
 * Maps summary report settings between XML files and objects in two ways. The XmlSerializer
 * methods save or load a whole SummaryReportDefinitionsXmlData through the attributes on these
 * classes, while the Get methods walk the file with LINQ to XML and fill the same classes by hand.
 * Both expect a ReportHeader element holding HeaderCell elements and repeated SummaryReport
 * elements, each with a PayItems and a ReportColumns child. Setting PayItemNumber.Number pads it
 * to ten characters, and pay item equality rests on that padded text. Nothing is shared between
 * calls: each static method works on the file it is given.
 */
namespace PELTELIN.CADD.Reports.Xml.Data
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Xml.Linq;
    using System.Xml.Serialization;

    using System.IO;

    /// <summary>
    /// Summary report definitions.
    /// Can be deserialized from XML.
    /// Can be serialized to XML.
    /// </summary>
    [Serializable]
    [XmlRoot("SummaryReports")]
    public class SummaryReportDefinitionsXmlData
    {
        /// <summary>
        /// Serialized as a single ReportHeader child of the SummaryReports root; the initializer
        /// gives a new instance an empty header instead of null.
        /// </summary>
        [XmlElement("ReportHeader")]
        public SummaryReportHeaderDefinition ReportHeaderDefinition { get; set; } = new SummaryReportHeaderDefinition();

        /// <summary>
        /// XmlElement on a list writes each definition as a sibling SummaryReport element directly
        /// under the root, with no wrapping list element, and deserialization collects them back in
        /// document order.
        /// </summary>
        [XmlElement("SummaryReport")]
        public List<SummaryReportDefinition> ReportDefinitions { get; set; } = new List<SummaryReportDefinition>();

        /// <summary>
        /// Deserialize the SummaryReportDefinitions from an XML file.
        /// </summary>
        /// <param name="filePath">Path to the XML file.</param>
        /// <returns>The SummaryReportDefinitions from the specified XML file</returns>
        public static SummaryReportDefinitionsXmlData DeserializeSummaryReportDefinitions(string filePath)
        {
            XmlSerializer deserializer = new XmlSerializer(typeof(SummaryReportDefinitionsXmlData));
            SummaryReportDefinitionsXmlData summaryReportDefinitions = null;

            FileInfo summaryReportConfigurationFile = new FileInfo(filePath);
            // A missing file returns null rather than throwing, so callers must check the result;
            // an existing file whose XML is malformed or whose root does not match makes
            // Deserialize throw InvalidOperationException.
            if(summaryReportConfigurationFile.Exists)
            {
                using (FileStream File = new FileStream(filePath, FileMode.Open, FileAccess.Read))
                {
                    // Members absent from the XML keep their initializer values, such as empty
                    // strings and the ReportColumns row defaults. Number's padding setter also
                    // runs during this call.
                    summaryReportDefinitions = (SummaryReportDefinitionsXmlData)deserializer.Deserialize(File);
                }
            }

            return summaryReportDefinitions;
        }

        /// <summary>
        /// Serialize the SummaryReportDefinitions into an XML file.
        /// </summary>
        /// <param name="summaryReportDefinitions">The SummaryReportDefinitions to be serialized.</param>
        /// <param name="filePath">Path to the XML file.</param>
        public static void SerializeSummaryReportDefinitions(SummaryReportDefinitionsXmlData summaryReportDefinitions, string filePath)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(SummaryReportDefinitionsXmlData));

            // StreamWriter creates the file or overwrites an existing one. Disposing it at the end
            // of the using block flushes the output, so the file is complete only after the block
            // exits.
            using (TextWriter tw = new StreamWriter(filePath))
            {
                // Each PayItemNumber is written with a nested Number element holding its padded
                // text, so saved numbers carry trailing spaces up to ten characters.
                xmlSerializer.Serialize(tw, summaryReportDefinitions);
            }
        }

        /// <summary>
        /// Get the SummaryReportHeaderDefinition from an XML file.
        /// </summary>
        /// <param name="filePath">Path to the XML file.</param>
        /// <returns>The SummaryReportHeaderDefinition in the specified XML file.</returns>
        public static SummaryReportHeaderDefinition GetSummaryReportHeaderDefinition(string filePath)
        {
            SummaryReportHeaderDefinition summaryReportHeaderDefOut = new SummaryReportHeaderDefinition();

            // Every ReportHeader element anywhere in the document contributes, so cells from
            // several headers end up in one flat list in document order. A file without any
            // ReportHeader yields an empty header rather than an error.
            XDocument xmlDocument = XDocument.Load(filePath);
            var elements = from item in xmlDocument.Descendants("ReportHeader")
                           select new
                           {
                               headerCell = item.Elements("HeaderCell")
                           };

            HeaderCell headerCellData;
            foreach (var element in elements)
            {
                foreach (var headerCell in element.headerCell)
                {
                    headerCellData              = new HeaderCell();
                    // Each HeaderCell needs all seven attributes: a missing one makes .Value throw
                    // NullReferenceException, and the whole call fails with no partial result.
                    headerCellData.Name         = headerCell.Attribute("name").Value;
                    headerCellData.Title        = headerCell.Attribute("title").Value;
                    headerCellData.StartRow     = headerCell.Attribute("startRow").Value;
                    headerCellData.StartColumn  = headerCell.Attribute("startColumn").Value;
                    headerCellData.RowSpan      = headerCell.Attribute("rowSpan").Value;
                    headerCellData.ColumnSpan   = headerCell.Attribute("columnSpan").Value;
                    headerCellData.TextAlignment= headerCell.Attribute("textAlignment").Value;

                    summaryReportHeaderDefOut.HeaderCells.Add(headerCellData);
                }
            }

            return summaryReportHeaderDefOut;
        }

        /// <summary>
        /// Get the SummaryReportDefinitions from an XML file.
        /// </summary>
        /// <param name="filePath">Path to the XML file.</param> 
        /// <returns>The SummaryReportDefinitions in the specified XML file.</returns>
        public static SummaryReportDefinitionsXmlData GetSummaryReportDefinitions(string filePath)
        {
            SummaryReportDefinitionsXmlData summaryReportDefinitionsOut = new SummaryReportDefinitionsXmlData();

            XDocument xmlDocument = XDocument.Load(filePath);
            // The query is lazy. The projection runs only when the foreach below enumerates it,
            // and it throws NullReferenceException for a SummaryReport lacking any listed
            // attribute or its PayItems or ReportColumns child.
            var elements = from item in xmlDocument.Descendants("SummaryReport")
                           select new
                           {
                               reportName   = item.Attribute("reportName").Value,
                               sortOrder    = item.Attribute("sortOrder").Value,
                               groupId      = item.Element("PayItems").Attribute("groupId").Value,
                               payItems     = item.Element("PayItems").Elements("PayItemNumber"),
                               startRow     = item.Element("ReportColumns").Attribute("startRow").Value,
                               endRow       = item.Element("ReportColumns").Attribute("endRow").Value,
                               reportColumns= item.Element("ReportColumns").Elements("Column")
                           };

            SummaryReportDefinition summaryReportDefinitionOut;
            PayItemNumber payItemNumberOut;
            ReportColumn reportColumnOut;

            foreach (var element in elements)
            {
                // A fresh definition per SummaryReport keeps the pay items and columns of
                // different reports apart. The result follows file order, not sortOrder, which is
                // only copied as text.
                summaryReportDefinitionOut                      = new SummaryReportDefinition();
                summaryReportDefinitionOut.ReportName           = element.reportName;
                summaryReportDefinitionOut.SortOrder            = element.sortOrder;
                summaryReportDefinitionOut.PayItems.GroupId     = element.groupId;
                // These overwrite the ReportColumnDefinition defaults with the text the file
                // holds, whatever it is; nothing checks that it is numeric.
                summaryReportDefinitionOut.ReportColumns.StartRow   = element.startRow;
                summaryReportDefinitionOut.ReportColumns.EndRow     = element.endRow;

                foreach (var payItem in element.payItems)
                {
                    // XElement.Value is the combined text of the element and its descendants, so a
                    // plain PayItemNumber text and a serialized nested Number element both read
                    // the same. A blank one is dropped before summarized is read, but
                    // whitespace-only text is not empty and still passes.
                    if (!string.IsNullOrEmpty(payItem.Value)) // Exclude if the element PayItemNumber is empty to avoid making an exception.
                    {
                        // summarized must be present and read as true or false in any letter case,
                        // otherwise Convert.ToBoolean throws FormatException. The Number setter
                        // pads the value, so 123 is stored as 123 followed by seven spaces.
                        payItemNumberOut = new PayItemNumber()
                        {
                            Number      = payItem.Value,
                            Summarized  = Convert.ToBoolean(payItem.Attribute("summarized").Value)
                        };

                        summaryReportDefinitionOut.PayItems.PayItemNumbers.Add(payItemNumberOut);
                    }
                }

                foreach (var reportColumn in element.reportColumns)
                {
                    reportColumnOut                     = new ReportColumn();
                    reportColumnOut.Name                = reportColumn.Attribute("name").Value;
                    reportColumnOut.DataColumn          = reportColumn.Attribute("dataColumn").Value;
                    reportColumnOut.Width               = reportColumn.Attribute("width").Value;
                    reportColumnOut.TextAlignment       = reportColumn.Attribute("textAlignment").Value;
                    // Unlike GetSummaryReportDefinition, include goes through Convert.ToBoolean
                    // here, so True and TRUE count as true, and any text other than true or false
                    // throws.
                    reportColumnOut.Include             = Convert.ToBoolean(reportColumn.Attribute("include").Value);

                    summaryReportDefinitionOut.ReportColumns.Columns.Add(reportColumnOut);
                }

                summaryReportDefinitionsOut.ReportDefinitions.Add(summaryReportDefinitionOut);
            }

            return summaryReportDefinitionsOut;
        }

        /// <summary>
        /// Get the SummaryReportDefinition of a given reportName from an XML file.
        /// </summary>
        /// <param name="reportName">Report name.</param>
        /// <param name="filePath">Path to the XML file.</param>
        /// <returns>The SummaryReportDefinition of the specified report from the given XML file.</returns>
        public static SummaryReportDefinition GetSummaryReportDefinition(string reportName, string filePath)
        {
            // The file is loaded on every call. The where clause compares reportName exactly and
            // case-sensitively, and it throws if any SummaryReport lacks that attribute.
            XDocument xmlDocument = XDocument.Load(filePath);
            var elements = from item in xmlDocument.Descendants("SummaryReport")
                            where item.Attribute("reportName").Value.ToString() == reportName
                            select new
                            {
                                reportName   = item.Attribute("reportName").Value,
                                sortOrder    = item.Attribute("sortOrder").Value,
                                groupId      = item.Element("PayItems").Attribute("groupId").Value,
                                payItems     = item.Element("PayItems").Elements("PayItemNumber"),
                                startRow     = item.Element("ReportColumns").Attribute("startRow").Value,
                                endRow       = item.Element("ReportColumns").Attribute("endRow").Value,
                                reportColumns= item.Element("ReportColumns").Elements("Column")
                            };
            // Created before the loop, so a name with no match returns an empty definition rather
            // than null. If several SummaryReport elements share the name, the scalar fields end
            // with the last match, while pay items and columns from every match are appended
            // together.
            SummaryReportDefinition summaryReportDefinitionOut = new SummaryReportDefinition();

            PayItemNumber payItemNumberOut;
            ReportColumn payItemColumnOut;

            foreach (var element in elements)
            {
                summaryReportDefinitionOut.ReportName           = element.reportName;
                summaryReportDefinitionOut.SortOrder            = element.sortOrder;
                summaryReportDefinitionOut.PayItems.GroupId     = element.groupId;
                summaryReportDefinitionOut.ReportColumns.StartRow   = element.startRow;
                summaryReportDefinitionOut.ReportColumns.EndRow     = element.endRow;

                foreach (var payItem in element.payItems)
                {
                    if (!string.IsNullOrEmpty(payItem.Value)) // Exclude if the element PayItemNumber is empty to avoid making an exception.
                    {
                        payItemNumberOut = new PayItemNumber()
                        {
                            Number      = payItem.Value,
                            Summarized  = Convert.ToBoolean(payItem.Attribute("summarized").Value)
                        };


                        summaryReportDefinitionOut.PayItems.PayItemNumbers.Add(payItemNumberOut);
                    }
                }

                foreach (var reportColumn in element.reportColumns)
                {
                    payItemColumnOut                    = new ReportColumn();
                    payItemColumnOut.Name               = reportColumn.Attribute("name").Value;
                    payItemColumnOut.DataColumn         = reportColumn.Attribute("dataColumn").Value;
                    payItemColumnOut.Width              = reportColumn.Attribute("width").Value;
                    payItemColumnOut.TextAlignment      = reportColumn.Attribute("textAlignment").Value;

                    // Only the exact lowercase text true sets Include. Any other value, including
                    // True, leaves the default false without throwing.
                    if (reportColumn.Attribute("include").Value == "true")
                    {
                        payItemColumnOut.Include        = true;
                    }

                    summaryReportDefinitionOut.ReportColumns.Columns.Add(payItemColumnOut);
                }
            }

            return summaryReportDefinitionOut;
        }
    }

    /// <summary>
    /// Contains the summary report header to write.
    /// </summary>
    [Serializable]
    public class SummaryReportHeaderDefinition
    {
        /// <summary>
        /// Each cell is a repeated HeaderCell element directly under ReportHeader, with no wrapping
        /// element.
        /// </summary>
        [XmlElement("HeaderCell")]
        public List<HeaderCell> HeaderCells { get; set; } = new List<HeaderCell>();
    }

    /// <summary>
    /// Data to write to the header title of the report.
    /// </summary>
    [Serializable]
    public class HeaderCell
    {
        /// <summary>
        /// Every HeaderCell field stays as the text read from its attribute, so positions and spans
        /// are not checked for being numeric.
        /// </summary>
        [XmlAttribute("name")]
        public string Name { get; set; } = "";

        [XmlAttribute("title")]
        public string Title { get; set; } = "";

        [XmlAttribute("startRow")]
        public string StartRow { get; set; } = "";

        [XmlAttribute("startColumn")]
        public string StartColumn { get; set; } = "";

        [XmlAttribute("rowSpan")]
        public string RowSpan { get; set; } = "";

        [XmlAttribute("columnSpan")]
        public string ColumnSpan { get; set; } = "";

        [XmlAttribute("textAlignment")]
        public string TextAlignment { get; set; } = "";
    }

    /// <summary>
    /// Summary report definition.
    /// </summary>
    [Serializable]
    public class SummaryReportDefinition
    {
        [XmlAttribute("reportName")]
        public string ReportName { get; set; } = "";

        [XmlAttribute("sortOrder")]
        public string SortOrder { get; set; } = "";

        [XmlElement("PayItems")]
        public PayItemDefinition PayItems { get; set; } = new PayItemDefinition();

        [XmlElement("ReportColumns")]
        public ReportColumnDefinition ReportColumns { get; set; } = new ReportColumnDefinition();
    }

    /// <summary>
    /// Pay item definitions.
    /// </summary>
    [Serializable]
    public class PayItemDefinition
    {
        [XmlAttribute("groupId")]
        public string GroupId { get; set; } = "";

        /// <summary>
        /// Serialized as one PayItemNumber child per entry, in list order, under the PayItems
        /// element that carries groupId.
        /// </summary>
        [XmlElement("PayItemNumber")]
        public List<PayItemNumber> PayItemNumbers { get; set;} = new List<PayItemNumber>();
    }

    /// <summary>
    /// Pay item definition.
    /// </summary>
    [Serializable]
    public class PayItemNumber
    {
        /// <summary>
        /// The backing field lets the setter pad every value before storing it.
        /// </summary>
        private string number = "";

        [XmlElement("Number")]
        public string Number 
        {
            get { return number; }
            // PadRight(10) adds spaces only up to ten characters: 12345 becomes 12345 plus five
            // spaces, while an eleven-character number is stored unchanged. The padding applies on
            // every assignment, including those made by XmlSerializer and by the Get methods.
            set { number = value.PadRight(10); }
        }

        [XmlAttribute("summarized")]
        public bool Summarized { get; set; } 

        /// <summary>
        /// Hashing and equality both use only the padded Number and ignore Summarized. After
        /// padding, 123 and 123 with a trailing space are equal, so a HashSet or Distinct keeps
        /// just one of them.
        /// </summary>
        public override int GetHashCode()
        {
            return Number.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            PayItemNumber PayItemNumberObj = obj as PayItemNumber;

            // Any object that is not a PayItemNumber, including null, compares unequal.
            if (PayItemNumberObj == null)
            {
                return false;
            }
            else
            {
                return Number.Equals(PayItemNumberObj.Number);
            }
        }
    }

    /// <summary>
    /// Definition of Columns in report.
    /// </summary>
    [Serializable]
    public class ReportColumnDefinition
    {
        /// <summary>
        /// These defaults remain when the serializer reads a ReportColumns element without these
        /// attributes; the Get methods replace them with the file's text on every read.
        /// </summary>
        [XmlAttribute("startRow")]
        public string StartRow { get; set; } = "4";

        [XmlAttribute("endRow")]
        public string EndRow { get; set; } = "60";

        [XmlElement("Column")]
        public List<ReportColumn> Columns { get; set; } = new List<ReportColumn>();
    }

    /// <summary>
    /// Report column.
    /// </summary>
    [Serializable]
    public class ReportColumn
    {
        /// <summary>
        /// Serialized as a true or false attribute and false unless set, so a column counts as
        /// included only when marked explicitly.
        /// </summary>
        [XmlAttribute("include")]
        public bool Include { get; set; } = false;

        [XmlAttribute("name")]
        public string Name { get; set; } = "";

        [XmlAttribute("dataColumn")]
        public string DataColumn { get; set; } = "";

        [XmlAttribute("width")]
        public string Width { get; set; } = "";

        [XmlAttribute("textAlignment")]
        public string TextAlignment { get; set; } = "";
    }
}
