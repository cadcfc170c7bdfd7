using System;
using System.ComponentModel;

using PELTELIN.CADD.Standards.Xml.Data;
using PELTELIN.CADD.Standards.Xml.Serialization;

namespace PELTELIN.CADD.Standards.Domain
{
    #region C3DLineTypeData
    /// <summary>
    /// The class is the representation of a single C3DLineType
    /// </summary>
    public class C3DLineTypeData
    {
        public virtual string LineTypeName { get; set; }
        public virtual string Description { get; set; }
    }
    #endregion

    #region FileData
    /// <summary>
    /// The class is the representation of a single File
    /// </summary>
    public class FileData
    {
        public virtual string FileMask { get; set; }
        public virtual string FileType { get; set; }
        public virtual string Description { get; set; }
        public virtual string Discipline { get; set; }
        public virtual string ModelName { get; set; }
        /// <summary>
        /// CriticalFile marks one of the required plan production drawings; FileStatus carries the
        /// same flag for a checked file.
        /// </summary>
        public virtual bool CriticalFile { get; set; }
        public virtual string ControlFile { get; set; }
        public virtual string FileGroup { get; set; }
        public virtual string TemplateFile { get; set; }
        public virtual string SeedFile { get; set; }
        public virtual string Action { get; set; }
        public virtual string SheetOrder { get; set; }
        public virtual string SheetPrefix { get; set; }
        public virtual string DrawingPrefix { get; set; }
        /// <summary>
        /// Inactive rows stay in the data, so consumers that list current standards need to filter
        /// on this flag.
        /// </summary>
        public virtual bool Inactive { get; set; }
    }
    #endregion

    #region FileStatus
    /// <summary>
    /// The class designates the status of a dgn or doc file.  Valid File Name is the file name validity
    /// against the standards.  Correct Folder means it is submitted to the correct project folder.
    /// Critial file means it is one of the required plan production drawings.
    /// </summary>
    public class FileStatus
    {
        /// <summary>
        /// ValidFileName and CorrectFolder are separate checks, so a file can have a valid name and
        /// still be in the wrong project folder.
        /// </summary>
        public virtual bool ValidFileName { get; set; }
        public virtual bool CorrectFolder { get; set; }
        public virtual bool CriticalFile { get; set; }
    }
    #endregion

    #region LevelData
    /// <summary>
    /// The class is the representation of a single LevelData
    /// </summary>
    public class LevelData
    {
        public virtual string LevelName { get; set; }
        public virtual string Description { get; set; }
        public virtual string SubGroup { get; set; }
        public virtual bool IsByLevelColor { get; set; }
        public virtual bool IsByLevelWeight { get; set; }
        public virtual bool IsByLevelLineStyle { get; set; }
        /// <summary>
        /// Transparency is a plain int with no range enforced here, so any bounds must be checked
        /// by whoever fills it.
        /// </summary>
        public virtual int Transparency { get; set; }
        public virtual bool Plot { get; set; }
        public virtual bool Inactive { get; set; }
        /// <summary>
        /// InactiveDate is a non-nullable DateTime, so an active level still carries a value,
        /// DateTime.MinValue by default, and Inactive decides whether it matters.
        /// </summary>
        public virtual DateTime InactiveDate { get; set; }
        public virtual DateTime LastModifiedDate { get; set; }
    }
    #endregion

    #region ConnectLevelData
    /// <summary>
    /// The class is the representation of a single ConnectLevel
    /// </summary>
    public class ConnectLevelData: LevelData
    {
        /// <summary>
        /// LevelNumber is a string rather than a number, so it keeps any text form as given and
        /// compares as text, not numerically.
        /// </summary>
        public virtual string LevelNumber { get; set; }
    }
    #endregion

    #region MSLevelData
    /// <summary>
    /// The class is the representation of a single MSLevel
    /// </summary>
    public class MsLevelData: LevelData
    {
        /// <summary>
        /// MsLevelData repeats the same string LevelNumber as ConnectLevelData instead of placing
        /// it on LevelData, so code handling a plain LevelData cannot reach it.
        /// </summary>
        public virtual string LevelNumber { get; set; }
    }
    #endregion

    #region MSLineStyleData
    /// <summary>
    /// The class is the representation of a single MS LineStyle
    /// </summary>
    public class MsLineStyleData
    {
        public virtual string LineStyleName { get; set; }
        public virtual string Description { get; set; }
    }
    #endregion

    #region MaterialData
    /// <summary>
    /// The class is the representation of a single Material
    /// </summary>
    public class MaterialData
    {
        public virtual string MaterialName { get; set; }
        public virtual string Description { get; set; }
    }
    #endregion

    #region RuleData
    /// <summary>
    /// The class is the representation of a single Rule
    /// </summary>
    public class RuleData
    {
        public virtual string RuleName { get; set; }
        public virtual string Description { get; set; }
        public virtual bool Inactive { get; set; }
    }
    #endregion

    #region SurveyFeatureData
    /// <summary>
    /// This class is the representation of a single Survey Feature
    /// </summary>
    public class SurveyFeatureData
    {
        public virtual string FeatureCode { get; set; }
        public virtual string FeatureZone { get; set; }
        /// <summary>
        /// IsLinear and IsPoint are independent flags; nothing here stops both or neither from
        /// being set.
        /// </summary>
        public virtual bool IsLinear { get; set; }
        public virtual bool IsPoint { get; set; }
    }
    #endregion

    #region DgnLibraryData
    /// <summary>
    /// This class is the representation of a single Dgn Library file.
    /// </summary>
    public class DgnLibraryData
    {
        public virtual string FileName { get; set; }
        public virtual string Description { get; set; }
        /// <summary>
        /// One library can be flagged as several kinds at once, since these three flags are not
        /// exclusive.
        /// </summary>
        public virtual bool IsLevelLibrary { get; set; }
        public virtual bool IsMaterialLibrary { get; set; }
        public virtual bool IsStyleLibrary { get; set; }
    }
    #endregion
}
