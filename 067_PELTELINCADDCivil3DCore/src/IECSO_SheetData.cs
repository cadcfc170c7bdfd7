/*
 * Declares the sheet's data as properties only, each with a getter and a setter, and no methods,
 * so COM clients read and write every value directly. The members run from file paths and dates,
 * through the sheet's names and descriptive strings and its flags, to two nested lists.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// The COM-visible interface of ECSO_SheetData: its public members, the only way COM clients reach the class
  /// (it declares no class interface).
  /// </summary>
  [ComVisible(true)]
  public interface IECSO_SheetData
  {
    /// <summary>
    /// The Dst, Dwg and PlotFile groups each pair a path with a creation DateTime and a
    /// modification DateTime.
    /// </summary>
    string DstFilePath { get; set; }
    DateTime DstCreateDate { get; set; }
    DateTime DstModifiedDate { get; set; }
    string DwgFilePath { get; set; }
    DateTime DwgCreateDate { get; set; }
    DateTime DwgModifiedDate { get; set; }
    string PlotFilePath { get; set; }
    string PlotFileExtension { get; set; }
    DateTime PlotFileCreateDate { get; set; }
    DateTime PlotFileModifiedDate { get; set; }
    /// <summary>
    /// Nothing in the interface ties these string forms to the DateTime members above, so each one
    /// is set separately.
    /// </summary>
    string PlotFileCreateDateStr { get; set; }
    string PlotFileModifiedDateStr { get; set; }
    /// <summary>
    /// The Original members sit beside the unprefixed ComponentName, SheetName, SheetTitle and
    /// SheetNumber, so a sheet holds both sets of values at once.
    /// </summary>
    string OriginalComponentName { get; set; }
    string OriginalSheetName { get; set; }
    string OriginalSheetTitle { get; set; }
    string OriginalSheetNumber { get; set; }
    string ComponentRefId { get; set; }
    string ComponentName { get; set; }
    string SheetName { get; set; }
    string SheetLayoutName { get; set; }
    string SheetOrder { get; set; }
    string SheetTypeName { get; set; }
    string SheetTitle { get; set; }
    string SheetNumber { get; set; }
    string SheetDescription { get; set; }
    /// <summary>
    /// These four match, by suffix, the four string members of IECSO_RevisionData.
    /// </summary>
    string LatestRevisionNumber { get; set; }
    string LatestRevisionBy { get; set; }
    string LatestRevisionDate { get; set; }
    string LatestRevisionDesc { get; set; }
    string County1 { get; set; }
    string County2 { get; set; }
    string County3 { get; set; }
    string DesignCheckedBy { get; set; }
    string DesignedBy { get; set; }
    string DrawingCheckedBy { get; set; }
    string DrawnBy { get; set; }
    string ESignature { get; set; }
    string FPID1 { get; set; }
    string FPID2 { get; set; }
    string FPID3 { get; set; }
    string ProjectDescription { get; set; }
    string RoadNumber { get; set; }
    string StructProjectName { get; set; }
    bool AllowPlotting { get; set; }
    bool MarkedAsObsolete { get; set; }
    bool IsForeignSheet { get; set; }
    bool Signed { get; set; }
    bool OverPlotted { get; set; }
    bool NeedsSaving { get; set; }
    /// <summary>
    /// Both lists are settable, so a client can replace a whole list as well as edit its items.
    /// </summary>
    List<ECSO_RevisionData> RevisionDataList { get; set; }
    List<ECSO_CustomPropertyBagData> CustomPropertyBagDataList { get; set; }
  }
}
