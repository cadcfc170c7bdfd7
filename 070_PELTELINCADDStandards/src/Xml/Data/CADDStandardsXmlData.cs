using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace PELTELIN.CADD.Standards.Xml.Data
{
    /// <summary>
    /// Root of the rules XML file, read and written by XmlSerializer; every type here needs a
    /// public parameterless constructor and public members, or the serializer cannot build it.
    /// </summary>
    [Serializable]
    [XmlRoot("CADDStandards")]
    public class CADDStandardsXmlData
    {
        /// <summary>
        /// Rules is a public field, not a property; XmlSerializer still maps it, but renaming it
        /// changes nothing in the XML since the element name is fixed here.
        /// </summary>
        [XmlElement("Rules")]
        public RulesXmlData Rules = new RulesXmlData();

        [Serializable]
        public class RulesXmlData
        {
            /// <summary>
            /// XmlElement on a list writes each Rule directly under Rules with no extra wrapper
            /// element; an empty list writes an empty Rules element and reads back as an empty
            /// list.
            /// </summary>
            [XmlElement("Rule")]
            public List<RuleXmlData> RulesList { get; set; } = new List<RuleXmlData>();
        }

        [Serializable]
        public class RuleXmlData
        {
            /// <summary>
            /// Stored as the Name attribute; the member name RuleName is not what appears in the
            /// file, so renaming the attribute breaks existing files.
            /// </summary>
            [XmlAttribute("Name")]
            public string RuleName { get; set; }

            [XmlElement("Description")]
            public string Description { get; set; }

            /// <summary>
            /// A missing Inactive element reads as false, so rules are active unless marked.
            /// </summary>
            [XmlElement("Inactive")]
            public bool Inactive { get; set; }

            /// <summary>
            /// Files and Levels are initialised so a rule read without those elements still has
            /// empty lists rather than null.
            /// </summary>
            [XmlElement("Files")]
            public FilesXmlData Files = new FilesXmlData();

            [XmlElement("Levels")]
            public LevelsXmlData Levels = new LevelsXmlData();
        }

        [Serializable]
        public class FilesXmlData
        {
            /// <summary>
            /// Each File element sits directly under Files; order in the file is kept in the list.
            /// </summary>
            [XmlElement("File")]
            public List<FileXmlData> FilesList { get; set; } = new List<FileXmlData>();
        }

        [Serializable]
        public class FileXmlData
        {
            /// <summary>
            /// FileMask is an attribute, so it must be a plain string value; a null mask is left
            /// out when written.
            /// </summary>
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

            /// <summary>
            /// Missing CriticalFile reads as false.
            /// </summary>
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

            /// <summary>
            /// SheetOrder is kept as text, so values such as those with letters and dots keep their
            /// exact form.
            /// </summary>
            [XmlElement("SheetOrder")]
            public string SheetOrder { get; set; }

            [XmlElement("SheetPrefix")]
            public string SheetPrefix { get; set; }

            [XmlElement("DrawingPrefix")]
            public string DrawingPrefix { get; set; }

            [XmlElement("Inactive")]
            public bool Inactive { get; set; }
        }

        [Serializable]
        public class LevelsXmlData
        {
            [XmlElement("Level")]
            public List<LevelXmlData> LevelsList { get; set; } = new List<LevelXmlData>();
        }

        /// <summary>
        /// Strings default to empty rather than null, so a level read without those elements still
        /// yields empty text.
        /// </summary>
        [Serializable]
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
            /// Transparency is an int with no range check here; a missing element reads as 0.
            /// </summary>
            [XmlElement("Transparency")]
            public virtual int Transparency { get; set; }

            [XmlElement("Plot")]
            public virtual bool Plot { get; set; }

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }

            /// <summary>
            /// Nested objects are created up front, so callers can read SurveyFeatureData, MsLevel,
            /// ConnectLevel and C3DLayer without null checks after a normal read; an explicit null
            /// assignment would leave the element out when written.
            /// </summary>
            [XmlElement("SurveyFeatureData")]
            public virtual SurveyFeatureXmlData SurveyFeatureData { get; set; } = new SurveyFeatureXmlData();

            [XmlElement("MsLevel")]
            public virtual MsLevelXmlData MsLevel { get; set; } = new MsLevelXmlData();

            [XmlElement("ConnectLevel")]
            public virtual ConnectLevelXmlData ConnectLevel { get; set; } = new ConnectLevelXmlData();

            /// <summary>
            /// The element is named C3dLayer while the property is C3DLayer; the file uses the
            /// attribute's spelling.
            /// </summary>
            [XmlElement("C3dLayer")]
            public virtual C3DLayerXmlData C3DLayer { get; set; } = new C3DLayerXmlData();
        }

        /// <summary>
        /// MsLevel and ConnectLevel carry the same shape; a change to one should be mirrored in the
        /// other to keep the file layouts alike.
        /// </summary>
        [Serializable]
        public class MsLevelXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";

            /// <summary>
            /// LevelNumber defaults to -1, so a missing element can be told apart from a real
            /// number 0.
            /// </summary>
            [XmlElement("LevelNumber")]
            public virtual int LevelNumber { get; set; } = -1;

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }

            [XmlElement("Color")]
            public virtual ColorXmlData Color { get; set; } = new ColorXmlData();

            [XmlElement("Weight")]
            public virtual WeightXmlData Weight { get; set; } = new WeightXmlData();

            /// <summary>
            /// Both MicroStation level shapes use MsLineStyleXmlData, while the C3D layer uses
            /// C3DLineTypeXmlData.
            /// </summary>
            [XmlElement("LineStyle")]
            public virtual MsLineStyleXmlData LineStyle { get; set; } = new MsLineStyleXmlData();

            [XmlElement("DgnLibrary")]
            public virtual DgnLibraryXmlData DgnLibrary { get; set; } = new DgnLibraryXmlData();

            [XmlElement("Material")]
            public virtual MaterialXmlData Material { get; set; } = new MaterialXmlData();
        }

        [Serializable]
        public class ConnectLevelXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";

            [XmlElement("LevelNumber")]
            public virtual int LevelNumber { get; set; } = -1;

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }

            [XmlElement("Color")]
            public virtual ColorXmlData Color { get; set; } = new ColorXmlData();

            [XmlElement("Weight")]
            public virtual WeightXmlData Weight { get; set; } = new WeightXmlData();

            [XmlElement("LineStyle")]
            public virtual MsLineStyleXmlData LineStyle { get; set; } = new MsLineStyleXmlData();

            [XmlElement("DgnLibrary")]
            public virtual DgnLibraryXmlData DgnLibrary { get; set; } = new DgnLibraryXmlData();

            [XmlElement("Material")]
            public virtual MaterialXmlData Material { get; set; } = new MaterialXmlData();
        }

        [Serializable]
        public class C3DLayerXmlData
        {
            [XmlAttribute("LevelName")]
            public virtual string LevelName { get; set; } = "";

            [XmlElement("Inactive")]
            public virtual bool Inactive { get; set; }

            [XmlElement("Color")]
            public virtual ColorXmlData Color { get; set; } = new ColorXmlData();

            [XmlElement("Weight")]
            public virtual WeightXmlData Weight { get; set; } = new WeightXmlData();

            [XmlElement("LineType")]
            public virtual C3DLineTypeXmlData LineType { get; set; } = new C3DLineTypeXmlData();

            [XmlElement("PlotStyle")]
            public virtual string PlotStyle { get; set; } = "";
        }

        /// <summary>
        /// Red, Green and Blue are attributes while ColorIndex is an element; a missing value reads
        /// as 0 in each case. No 0–255 range is enforced.
        /// </summary>
        [Serializable]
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

        [Serializable]
        public class WeightXmlData
        {
            [XmlElement("MsIndex")]
            public virtual int MsIndex { get; set; }

            /// <summary>
            /// The element is C3dThickness while the property is C3DThickness; as a float it is
            /// written in the serializer's invariant number format.
            /// </summary>
            [XmlElement("C3dThickness")]
            public virtual float C3DThickness { get; set; }
        }

        [Serializable]
        public class MsLineStyleXmlData
        {
            [XmlAttribute("LineStyleName")]
            public virtual string LineStyleName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        [Serializable]
        public class C3DLineTypeXmlData
        {
            [XmlAttribute("LineTypeName")]
            public virtual string LineTypeName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";
        }

        /// <summary>
        /// The three Is…Library flags are independent, so one file may be flagged as more than one
        /// library kind.
        /// </summary>
        [Serializable]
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

        [Serializable]
        public class MaterialXmlData
        {
            [XmlAttribute("MaterialName")]
            public virtual string MaterialName { get; set; } = "";

            [XmlElement("Description")]
            public virtual string Description { get; set; } = "";

            /// <summary>
            /// A material holds its own library object, separate from the DgnLibrary of the level
            /// that holds it.
            /// </summary>
            [XmlElement("DgnLibrary")]
            public virtual DgnLibraryXmlData DgnLibrary { get; set; } = new DgnLibraryXmlData();
        }

        /// <summary>
        /// IsLinear and IsPoint are independent flags; nothing here stops both being true or both
        /// false.
        /// </summary>
        [Serializable]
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
