/*
 * Defines the XmlSerializer object model for the lookup XML: a CADDStandardsLookup root with one
 * section each for rules, files, levels, colours, weights, line styles, line types, DGN libraries,
 * materials and survey features, each section wrapping a list of entries. The strings in the
 * attributes, not the member names, decide which element and attribute names are read and written,
 * so renaming a member is harmless but editing a string stops existing files from loading into it.
 * Sections and most string members start with non-null defaults, so a document that omits them
 * still yields empty lists and empty strings. Level entries are the richest, nesting MSLevel,
 * ConnectLevel, C3DLayer and SurveyFeatureData blocks.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;
// ReSharper disable ConvertToAutoProperty

// ReSharper disable InconsistentNaming

namespace PELTELIN.CADD.Standards.Core.Xml.Data
{
    [XmlRoot("CADDStandardsLookup")]
    [System.SerializableAttribute()]
    public class CADDStandardsLookupXmlData
    {
        /// <summary>
        /// Each section is a public field pre-filled with an empty wrapper; XmlSerializer builds
        /// the root through its default constructor, so a section absent from the file stays as
        /// this empty instance rather than null.
        /// </summary>
        [XmlElement("Rules")]
        public RulesXmlData Rules = new RulesXmlData();
        [XmlElement("Files")]
        public FilesXmlData Files = new FilesXmlData();
        [XmlElement("Levels")]        
        public LevelsXmlData Levels = new LevelsXmlData();
        [XmlElement("Colors")]
        public ColorsXmlData Colors = new ColorsXmlData();
        [XmlElement("Weights")]
        public WeightsXmlData Weights = new WeightsXmlData();
        [XmlElement("MsLineStyles")]       
        public MsLineStylesXmlData MsLineStyles = new MsLineStylesXmlData();
        [XmlElement("C3DLineTypes")]
        public C3DLineTypesXmlData C3DLineTypes = new C3DLineTypesXmlData();
        [XmlElement("DgnLibraries")]
        public DgnLibrariesXmlData DgnLibraries = new DgnLibrariesXmlData();
        [XmlElement("Materials")]
        public MaterialsXmlData Materials = new MaterialsXmlData();
        [XmlElement("SurveyFeatures")]
        public SurveyFeaturesXmlData SurveyFeatures = new SurveyFeaturesXmlData();

        /// <summary>
        /// XmlElement on a list means each Rule element sits directly inside Rules with no extra
        /// wrapping element; every list property below follows the same pattern.
        /// </summary>
        [System.SerializableAttribute()]
        public class RulesXmlData
        {
            [XmlElement("Rule")]
            public List<RuleXmlData> RulesList { get; set; } = new List<RuleXmlData>();
        }

        [System.SerializableAttribute()]
        public class RuleXmlData
        {
            /// <summary>
            /// The rule name is read from an attribute called Name, while Description and Inactive
            /// are child elements of Rule.
            /// </summary>
            [XmlAttribute("Name")]
            public string RuleName { get; set; }
            [XmlElement("Description")]
            public string Description { get; set; }
            /// <summary>
            /// Like every bool here, this must hold true, false, 1 or 0; any other text makes
            /// Deserialize throw InvalidOperationException, and a missing element leaves false.
            /// </summary>
            [XmlElement("Inactive")]
            public bool Inactive { get; set; }
        }

        [System.SerializableAttribute()]
        public class FilesXmlData
        {
            [XmlElement("File")]
            public List<FileXmlData> FilesList { get; set; } = new List<FileXmlData>();
        }

        /// <summary>
        /// One file-naming entry: FileMask is the only attribute and every other member is a child
        /// element, with CriticalFile and Inactive parsed as booleans and SheetOrder and the
        /// prefixes kept as plain strings, so no numeric check happens on load.
        /// </summary>
        [System.SerializableAttribute()]
        public class FileXmlData
        {
            [XmlAttribute("FileMask")]
            public string FileMask { get; set; }
            /// <summary>
            /// Unlike the level classes, these strings have no initializer, so an omitted element
            /// leaves null rather than an empty string.
            /// </summary>
            [XmlElement("FileType")]
            public string FileType { get; set; }
            [XmlElement("Description")]
            public string Description { get; set; }
            [XmlElement("Discipline")]
            public string Discipline { get; set; }
            [XmlElement("ModelName")]
            public string ModelName { get; set; }
            [XmlElement("CriticalFile")]
            public bool CriticalFile { get; set; }
            [XmlElement("ControlFile")]
            public string ControlFile { get; set; }
            [XmlElement("FileGroup")]
            public string FileGroup { get; set; }
            [XmlElement("TemplateFile")]
            public string TemplateFile { get; set; }
            [XmlElement("SeedFile")]
            public string SeedFile { get; set; }
            [XmlElement("Action")]
            public string Action { get; set; }
            [XmlElement("SheetOrder")]
            public string SheetOrder { get; set; }
            [XmlElement("SheetPrefix")]
            public string SheetPrefix { get; set; }
            [XmlElement("DrawingPrefix")]
            public string DrawingPrefix { get; set; }
            [XmlElement("Inactive")]
            public bool Inactive { get; set; }
        }

        [System.SerializableAttribute()]
        public class LevelsXmlData
        {
            [XmlElement("Level")]
            public List<LevelXmlData> LevelsList { get; set; } = new List<LevelXmlData>();
        }

        /// <summary>
        /// One level: shared settings as child elements plus four nested blocks, each read from a
        /// child element whose name differs from its field (MSLevel fills MsLevelXmlData); the
        /// blocks are pre-created, so a level missing one still has a block holding the defaults.
        /// </summary>
        [System.SerializableAttribute()]
        public class LevelXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";
            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
            [XmlElement("IsByLevelColor")]
            public virtual bool IsByLevelColor { get; set; }
            [XmlElement("IsByLevelWeight")]
            public virtual bool IsByLevelWeight { get; set; }
            [XmlElement("IsByLevelLineStyle")]
            public virtual bool IsByLevelLineStyle { get; set; }
            /// <summary>
            /// Parsed as an integer with no range check here; non-numeric text makes
            /// deserialization throw.
            /// </summary>
            [XmlElement("Transparency")]
            public virtual int Transparency { get; set; }
            [XmlElement("Plot")]
            public virtual bool Plot { get; set; }
            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }
            [XmlElement("SubGroup")]
            public virtual string SubGroup { get; set; } = "";
            [XmlElement("MSLevel")]
            public MsLevelXmlData MsLevelXmlData = new MsLevelXmlData();
            [XmlElement("ConnectLevel")]
            public ConnectLevelXmlData ConnectLevelXmlData = new ConnectLevelXmlData();
            [XmlElement("C3DLayer")]
            public C3DLayerXmlData C3DLayerXmlData = new C3DLayerXmlData();
            /// <summary>
            /// Reuses SurveyFeatureXmlData, the same type as the SurveyFeatures entries, so
            /// FeatureCode is an attribute in this block too.
            /// </summary>
            [XmlElement("SurveyFeatureData")]
            public SurveyFeatureXmlData SurveyFeatureXmlData = new SurveyFeatureXmlData();
        }

        /// <summary>
        /// ConnectLevelXmlData has identical members and XML names, but the two are separate types,
        /// so a member added to one is not read for the other.
        /// </summary>
        [System.SerializableAttribute()]
        public class MsLevelXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";
            /// <summary>
            /// Starts at -1 and stays there when the LevelNumber element is absent, whereas an
            /// explicit 0 becomes 0.
            /// </summary>
            [XmlElement("LevelNumber")]
            public virtual int LevelNumber { get; set; } = -1;
            [XmlElement("ColorIndex")]
            public virtual int ColorIndex { get; set; }
            /// <summary>
            /// Kept as raw text; nothing here checks its format.
            /// </summary>
            [XmlElement("RGBColor")]
            public virtual string RGBColor { get; set; } = "";
            /// <summary>
            /// Parsed in XML number format, which uses a period regardless of machine culture, so
            /// 0.35 loads but 0,35 makes deserialization throw.
            /// </summary>
            [XmlElement("LineWeight")]
            public virtual float LineWeight { get; set; }            
            [XmlElement("LineStyle")]
            public virtual string LineStyle { get; set; } = "";
            [XmlElement("DgnLibraryName")]
            public virtual string DgnLibraryName { get; set; } = "";
            [XmlElement("IsLevelLibrary")]
            public virtual bool IsLevelLibrary { get; set; }
            [XmlElement("MaterialName")]
            public virtual string MaterialName { get; set; } = "";
            [XmlElement("MaterialDescription")]
            public virtual string MaterialDescription { get; set; } = "";
            [XmlElement("IsMaterialLibrary")]
            public virtual bool IsMaterialLibrary { get; set; }
            [XmlElement("IsStyleLibrary")]
            public virtual bool IsStyleLibrary { get; set; }
            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }
        }

        [System.SerializableAttribute()]
        public class ConnectLevelXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";
            [XmlElement("LevelNumber")]
            public virtual int LevelNumber { get; set; } = -1;
            [XmlElement("ColorIndex")]
            public virtual int ColorIndex { get; set; }
            [XmlElement("RGBColor")]
            public virtual string RGBColor { get; set; } = "";
            [XmlElement("LineWeight")]
            public virtual float LineWeight { get; set; }
            [XmlElement("LineStyle")]
            public virtual string LineStyle { get; set; } = "";
            [XmlElement("DgnLibraryName")]
            public virtual string DgnLibraryName { get; set; } = "";
            [XmlElement("IsLevelLibrary")]
            public virtual bool IsLevelLibrary { get; set; }
            [XmlElement("MaterialName")]
            public virtual string MaterialName { get; set; } = "";
            [XmlElement("MaterialDescription")]
            public virtual string MaterialDescription { get; set; } = "";
            [XmlElement("IsMaterialLibrary")]
            public virtual bool IsMaterialLibrary { get; set; }
            [XmlElement("IsStyleLibrary")]
            public virtual bool IsStyleLibrary { get; set; }
            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }
        }

        /// <summary>
        /// Carries a smaller set than the MSLevel and ConnectLevel blocks: colour only as RGB text,
        /// and LineType and PlotStyle in place of LineStyle and the library flags.
        /// </summary>
        [System.SerializableAttribute()]
        public class C3DLayerXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";
            [XmlElement("RGBColor")]
            public virtual string RGBColor { get; set; } = "";
            [XmlElement("LineWeight")]
            public virtual float LineWeight { get; set; }
            [XmlElement("LineType")]
            public virtual string LineType { get; set; } = "";
            [XmlElement("PlotStyle")]
            public virtual string PlotStyle { get; set; } = "";
            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }
        }

        [System.SerializableAttribute()]
        public class ColorsXmlData
        {
            [XmlElement("Color")]
            public List<ColorXmlData> ColorsList { get; set; } = new List<ColorXmlData>();

        }

        /// <summary>
        /// Mixes forms: Red, Green and Blue are attributes of Color while ColorName, Description
        /// and ColorIndex are child elements, e.g. a Color with Red=255 Green=0 Blue=0 and a
        /// ColorName child; the channels have no 0 to 255 check.
        /// </summary>
        [System.SerializableAttribute()]
        public class ColorXmlData
        {
            [XmlElement("ColorName")]
            public virtual string ColorName { get; set; } = "";
            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
            [XmlElement("ColorIndex")]
            public virtual int ColorIndex { get; set; }
            [XmlAttribute("Red")]
            public virtual int Red { get; set; }
            [XmlAttribute("Green")]
            public virtual int Green { get; set; }
            [XmlAttribute("Blue")]
            public virtual int Blue { get; set; }
        }

        [System.SerializableAttribute()]
        public class WeightsXmlData
        {
            [XmlElement("Weight")]
            public List<WeightXmlData> WeightsList { get; set; } = new List<WeightXmlData>();
        }

        /// <summary>
        /// Pairs an MsIndex integer with a float read from an element spelled C3dThickness with a
        /// lower-case d, while the property is C3DThickness; only the element spelling matters in
        /// files.
        /// </summary>
        [System.SerializableAttribute()]
        public class WeightXmlData
        {
            [XmlElement("MsIndex")]
            public virtual int MsIndex { get; set; }
            [XmlElement("C3dThickness")]
            public virtual float C3DThickness { get; set; }
        }

        [System.SerializableAttribute()]
        public class MsLineStylesXmlData
        {
            [XmlElement("MsLineStyle")]
            public List<MsLineStyleXmlData> MsLineStylesList { get; set; } = new List<MsLineStyleXmlData>();
        }

        /// <summary>
        /// The name is an attribute and Description a child element, the same shape the
        /// MsLineStyles reader expects from MsLineStyle entries.
        /// </summary>
        [System.SerializableAttribute()]
        public class MsLineStyleXmlData
        {
            [XmlAttribute("LineStyleName")]
            public virtual string LineStyleName { get; set; } = "";
            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [System.SerializableAttribute()]
        public class C3DLineTypesXmlData
        {
            [XmlElement("C3DLineType")]
            public List<C3DLineTypeXmlData> C3DLineTypesList { get; set; } = new List<C3DLineTypeXmlData>();
        }

        [System.SerializableAttribute()]
        public class C3DLineTypeXmlData
        {
            [XmlAttribute("LineTypeName")]
            public virtual string LineTypeName { get; set; } = "";
            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [System.SerializableAttribute()]
        public class DgnLibrariesXmlData
        {
            [XmlElement("DgnLibrary")]
            public List<DgnLibraryXmlData> DgnLibrariesList { get; set; } = new List<DgnLibraryXmlData>();
        }

        /// <summary>
        /// FileName is the key attribute; the three library flags are independent booleans, so one
        /// library may have any combination of them set.
        /// </summary>
        [System.SerializableAttribute()]
        public class DgnLibraryXmlData
        {
            [XmlAttribute("FileName")]
            public virtual string FileName { get; set; } = "";
            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
            [XmlElement("IsLevelLibrary")]
            public virtual bool IsLevelLibrary { get; set; }
            [XmlElement("IsMaterialLibrary")]
            public virtual bool IsMaterialLibrary { get; set; }
            [XmlElement("IsStyleLibrary")]
            public virtual bool IsStyleLibrary { get; set; }
        }

        [System.SerializableAttribute()]
        public class MaterialsXmlData
        {
            [XmlElement("Material")]
            public List<MaterialXmlData> MaterialsList { get; set; } = new List<MaterialXmlData>();
        }

        [System.SerializableAttribute()]
        public class MaterialXmlData
        {
            [XmlAttribute("MaterialName")]
            public virtual string MaterialName { get; set; } = "";
            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [System.SerializableAttribute()]
        public class SurveyFeaturesXmlData
        {
            [XmlElement("SurveyFeature")]
            public List<SurveyFeatureXmlData> SurveyFeaturesList { get; set; } = new List<SurveyFeatureXmlData>();
        }

        /// <summary>
        /// Used both for SurveyFeatures entries and for the SurveyFeatureData block inside each
        /// level; FeatureZone is kept as free text.
        /// </summary>
        [System.SerializableAttribute()]
        public class SurveyFeatureXmlData
        {
            [XmlAttribute("FeatureCode")]
            public virtual string FeatureCode { get; set; } = "";
            [XmlElement("FeatureZone")]
            public virtual string FeatureZone { get; set; } = "";
            [XmlElement("IsLinear")]
            public virtual bool IsLinear { get; set; }
            [XmlElement("IsPoint")]
            public virtual bool IsPoint { get; set; }
        }
    }
}
