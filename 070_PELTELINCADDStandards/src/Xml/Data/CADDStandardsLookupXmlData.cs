/*
 * Maps the whole standards lookup XML document, rooted at a CADDStandardsLookup element, onto
 * objects for XmlSerializer, and writes such objects back to a file. The root holds one section
 * per kind of standard; each section is a wrapper class whose list gathers the repeated child
 * elements, and levels nest per-platform detail objects. Sections, lists and nested objects are
 * all created by initializers, so members absent from a file stay empty rather than null, and
 * string and numeric defaults hold for absent elements. Reading then writing keeps what these
 * classes map and drops any element they do not declare.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Standards.Xml.Data
{
    [System.Serializable]
    [XmlRoot("CADDStandardsLookup")]
    public class CADDStandardsLookupXmlData
    {
        /// <summary>
        /// XmlSerializer goes by the XmlElement names, not the field names. Renaming a field keeps
        /// the file format, while changing an element name stops existing files from filling that
        /// member.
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
        /// The file is opened read-only with FileMode.Open, so a missing file throws
        /// FileNotFoundException, and the using block closes the stream even when deserializing
        /// fails. Malformed XML, a root other than CADDStandardsLookup, or bool or number text that
        /// does not parse makes Deserialize throw InvalidOperationException.
        /// </summary>
        public static CADDStandardsLookupXmlData DeserializeStandardsLookupXmlFile(string standardsLookupXmlFilePath)
        {
            var serializer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));
            CADDStandardsLookupXmlData standardsLookupXmlData = null;

            using (var reader = new FileStream(standardsLookupXmlFilePath, FileMode.Open, FileAccess.Read))
            {
                standardsLookupXmlData = (CADDStandardsLookupXmlData)serializer.Deserialize(reader);
            }

            return standardsLookupXmlData;
        }
        /// <summary>
        /// StreamWriter creates the file or overwrites an existing one, and disposing it at the end
        /// of the using block flushes the text. Strings left null are left out of the output, while
        /// empty strings are written as empty elements.
        /// </summary>
        public static void SerializeStandardsLookupXmlFile(CADDStandardsLookupXmlData standardsLookupXmlData, string outputFilePath )
        {
            var serializer = new XmlSerializer(typeof(CADDStandardsLookupXmlData));

            using (TextWriter writer = new StreamWriter(outputFilePath))
            {
                serializer.Serialize(writer, standardsLookupXmlData);
            }
        }

        [System.Serializable]
        public class RulesXmlData
        {
            /// <summary>
            /// XmlElement on a list puts each Rule directly inside Rules with no extra wrapper
            /// element. Read items are added to the list the initializer created, so a Rules
            /// element with no Rule children gives an empty list, not null; the other sections work
            /// the same way.
            /// </summary>
            [XmlElement("Rule")]
            public List<RuleXmlData> RulesList { get; set; } = new List<RuleXmlData>();
        }

        [System.Serializable]
        public class RuleXmlData
        {
            /// <summary>
            /// The rule name is read from a Name attribute on each Rule element.
            /// </summary>
            [XmlAttribute("Name")]
            public string RuleName { get; set; }

            [XmlElement("Description")]
            public string Description { get; set; }

            [XmlElement("Inactive")]
            public bool Inactive { get; set; }
        }

        [System.Serializable]
        public class FilesXmlData
        {
            [XmlElement("File")]
            public List<FileXmlData> FilesList { get; set; } = new List<FileXmlData>();
        }

        /// <summary>
        /// One File entry is keyed by its FileMask attribute, with everything else as child
        /// elements. Its strings have no initializer, so an absent element leaves null rather than
        /// the empty string used by the level classes. SheetOrder stays text and is not checked
        /// here.
        /// </summary>
        [System.Serializable]
        public class FileXmlData
        {

            [XmlAttribute("FileMask")]
            public string FileMask { get; set; }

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

        [System.Serializable]
        public class LevelsXmlData
        {
            [XmlElement("Level")]
            public List<LevelXmlData> LevelsList { get; set; } = new List<LevelXmlData>();
        }

        /// <summary>
        /// Describes one level by its LevelName attribute plus shared settings, and carries four
        /// nested objects read from the MSLevel, ConnectLevel, C3DLayer and SurveyFeatureData child
        /// elements. These are public fields, which XmlSerializer handles like properties. Each
        /// starts as a new object, so a level missing one of them still has an instance with
        /// default values.
        /// </summary>
        [System.Serializable]
        public class LevelXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";

            [XmlElement("SubGroup")]
            public virtual string SubGroup { get; set; } = "";

            [XmlElement("IsByLevelColor")]
            public virtual bool IsByLevelColor { get; set; }

            [XmlElement("IsByLevelWeight")]
            public virtual bool IsByLevelWeight { get; set; }

            [XmlElement("IsByLevelLineStyle")]
            public virtual bool IsByLevelLineStyle { get; set; }

            /// <summary>
            /// Read as a whole number; nothing here limits its range.
            /// </summary>
            [XmlElement("Transparency")]
            public virtual int Transparency { get; set; }

            [XmlElement("Plot")]
            public virtual bool Plot { get; set; }

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }

            [XmlElement("MSLevel")]
            public MsLevelXmlData MsLevelXmlData = new MsLevelXmlData();

            [XmlElement("ConnectLevel")]
            public ConnectLevelXmlData ConnectLevelXmlData = new ConnectLevelXmlData();

            [XmlElement("C3DLayer")]
            public C3DLayerXmlData C3DLayerXmlData = new C3DLayerXmlData();

            /// <summary>
            /// Uses the same class as the entries of the SurveyFeatures section, so one level can
            /// carry a feature code, a zone and the linear or point flags.
            /// </summary>
            [XmlElement("SurveyFeatureData")]
            public SurveyFeatureXmlData SurveyFeatureXmlData = new SurveyFeatureXmlData();

        }

        /// <summary>
        /// Shares every member and element name with ConnectLevelXmlData. The two are separate
        /// types, so a member added to one does not appear in the other.
        /// </summary>
        [System.Serializable]
        public class MsLevelXmlData
        {

            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";

            /// <summary>
            /// An absent LevelNumber element leaves -1, which sets it apart from a level numbered
            /// 0. ColorIndex has no such default and reads as 0 when missing.
            /// </summary>
            [XmlElement("LevelNumber")]
            public virtual int LevelNumber { get; set; } = -1;

            [XmlElement("ColorIndex")]
            public virtual int ColorIndex { get; set; }

            /// <summary>
            /// Kept as text, with no parsing or format check here.
            /// </summary>
            [XmlElement("RGBColor")]
            public virtual string RGBColor { get; set; } = "";

            [XmlElement("LineStyle")]
            public virtual string LineStyle { get; set; } = "";

            /// <summary>
            /// The text must be a number in XML's invariant form, such as 0.35 with a dot, whatever
            /// the machine's culture.
            /// </summary>
            [XmlElement("LineWeight")]
            public virtual float LineWeight { get; set; }

            [XmlElement("IsLevelLibrary")]
            public virtual bool IsLevelLibrary { get; set; }

            [XmlElement("IsMaterialLibrary")]
            public virtual bool IsMaterialLibrary { get; set; }

            [XmlElement("IsStyleLibrary")]
            public virtual bool IsStyleLibrary { get; set; }

            [XmlElement("DgnLibraryName")]
            public virtual string DgnLibraryName { get; set; } = "";

            [XmlElement("MaterialName")]
            public virtual string MaterialName { get; set; } = "";

            [XmlElement("MaterialDescription")]
            public virtual string MaterialDescription { get; set; } = "";

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }
        }

        [System.Serializable]
        public class ConnectLevelXmlData
        {

            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";

            /// <summary>
            /// Same -1 default for an absent element as in MsLevelXmlData.
            /// </summary>
            [XmlElement("LevelNumber")]
            public virtual int LevelNumber { get; set; } = -1;

            [XmlElement("ColorIndex")]
            public virtual int ColorIndex { get; set; }

            [XmlElement("RGBColor")]
            public virtual string RGBColor { get; set; } = "";

            [XmlElement("LineStyle")]
            public virtual string LineStyle { get; set; } = "";

            [XmlElement("LineWeight")]
            public virtual float LineWeight { get; set; }

            [XmlElement("IsLevelLibrary")]
            public virtual bool IsLevelLibrary { get; set; }

            [XmlElement("IsMaterialLibrary")]
            public virtual bool IsMaterialLibrary { get; set; }

            [XmlElement("IsStyleLibrary")]
            public virtual bool IsStyleLibrary { get; set; }

            [XmlElement("DgnLibraryName")]
            public virtual string DgnLibraryName { get; set; } = "";

            [XmlElement("MaterialName")]
            public virtual string MaterialName { get; set; } = "";

            [XmlElement("MaterialDescription")]
            public virtual string MaterialDescription { get; set; } = "";

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }
        }

        [System.Serializable]
        public class C3DLayerXmlData
        {
            /// <summary>
            /// The layer's name is still bound to a LevelName attribute. Its line style is held as
            /// LineType text, and LineWeight is a float as in the other level forms.
            /// </summary>
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";

            [XmlElement("RGBColor")]
            public virtual string RGBColor { get; set; } = "";

            [XmlElement("LineType")]
            public virtual string LineType { get; set; } = "";

            [XmlElement("LineWeight")]
            public virtual float LineWeight { get; set; }

            [XmlElement("PlotStyle")]
            public virtual string PlotStyle { get; set; } = "";

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }
        }

        [System.Serializable]
        public class ColorsXmlData
        {
            [XmlElement("Color")]
            public List<ColorXmlData> ColorsList { get; set; } = new List<ColorXmlData>();
        }

        /// <summary>
        /// Mixes forms: ColorIndex, ColorName and Description are child elements, while Red, Green
        /// and Blue are attributes on the Color element itself. The channel values are plain ints
        /// read without any range check.
        /// </summary>
        [System.Serializable]
        public class ColorXmlData
        {
            [XmlElement("ColorIndex")]
            public virtual int ColorIndex { get; set; }

            [XmlAttribute("Red")]
            public virtual int Red { get; set; }

            [XmlAttribute("Green")]
            public virtual int Green { get; set; }

            [XmlAttribute("Blue")]
            public virtual int Blue { get; set; }

            [XmlElement("ColorName")]
            public virtual string ColorName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [System.Serializable]
        public class WeightsXmlData
        {
            [XmlElement("Weight")]
            public List<WeightXmlData> WeightsList { get; set; } = new List<WeightXmlData>();
        }

        /// <summary>
        /// Pairs an MsIndex with a C3DThickness. The element is spelled C3dThickness, and XML names
        /// are case-sensitive, so files must use exactly that casing.
        /// </summary>
        [System.Serializable]
        public class WeightXmlData
        {
            [XmlElement("MsIndex")]
            public virtual int MsIndex { get; set; }

            [XmlElement("C3dThickness")]
            public virtual float C3DThickness { get; set; }
        }

        /// <summary>
        /// The MsLineStyles, C3DLineTypes, DgnLibraries, Materials and SurveyFeatures sections use
        /// the same element and attribute names as the XElement readers of those names, so both
        /// views read the same file. Where those readers throw on a missing Description or
        /// attribute, deserializing here leaves the empty-string default.
        /// </summary>
        [System.Serializable]
        public class MsLineStylesXmlData
        {
            [XmlElement("MsLineStyle")]
            public List<MsLineStyleXmlData> MsLineStylesList { get; set; } = new List<MsLineStyleXmlData>();
        }

        [System.Serializable]
        public class MsLineStyleXmlData
        {
            [XmlAttribute("LineStyleName")]
            public virtual string LineStyleName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [System.Serializable]
        public class C3DLineTypesXmlData
        {
            [XmlElement("C3DLineType")]
            public List<C3DLineTypeXmlData> C3DLineTypesList { get; set; } = new List<C3DLineTypeXmlData>();
        }

        [System.Serializable]
        public class C3DLineTypeXmlData
        {
            [XmlAttribute("LineTypeName")]
            public virtual string LineTypeName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [System.Serializable]
        public class DgnLibrariesXmlData
        {
            [XmlElement("DgnLibrary")]
            public List<DgnLibraryXmlData> DgnLibrariesList { get; set; } = new List<DgnLibraryXmlData>();
        }

        /// <summary>
        /// The three library-kind flags are independent, so one library may be marked as more than
        /// one kind.
        /// </summary>
        [System.Serializable]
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

        [System.Serializable]
        public class MaterialsXmlData
        {
            [XmlElement("Material")]
            public List<MaterialXmlData> MaterialsList { get; set; } = new List<MaterialXmlData>();
        }

        [System.Serializable]
        public class MaterialXmlData
        {
            [XmlAttribute("MaterialName")]
            public virtual string MaterialName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [System.Serializable]
        public class SurveyFeaturesXmlData
        {
            [XmlElement("SurveyFeature")]
            public List<SurveyFeatureXmlData> SurveyFeaturesList { get; set; } = new List<SurveyFeatureXmlData>();
        }

        /// <summary>
        /// Serves both as a SurveyFeatures list entry and as the per-level SurveyFeatureData
        /// object, so a member added here appears in both places.
        /// </summary>
        [System.Serializable]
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
