/*
 * Holds everything known about one sheet. This covers the paths and timestamps of its sheet set
 * file, drawing and plot file, and its original and current name, number, title and component. It
 * also holds title block fields, plot and status flags, and lists of revisions and custom
 * properties. Most string fields start as a single space rather than empty, unlike the other ECSO
 * classes, so an unset field is never an empty string. Sheets sort through IComparable by the
 * string sheetOrder alone.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  #region ECSO_SheetData

  //
  // ECSO_SheetData
  //
  //  Class describing the characteristics of an ECSO sheet.
  //
  //  INPUT : None
  //
  //  OUTPUT : None
  //
  [Serializable]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("PELTELIN.CADD.Civil3D.Core.ECSO_SheetData")]
  [Guid("9C046EA1-5E23-46D2-BD9E-5D4B0F0BE9D5")]
  public class ECSO_SheetData : IECSO_SheetData, IComparable
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string dstFilePath = " ";
    /// <summary>
    /// Left at DateTime.MinValue until set, like the other DateTime fields here.
    /// </summary>
    private DateTime dstCreateDate;
    private DateTime dstModifiedDate;
    private string dwgFilePath = " ";
    private DateTime dwgCreateDate;
    private DateTime dwgModifiedDate;
    /// <summary>
    /// Starts as a single space, not empty, as do most strings in this class.
    /// </summary>
    private string plotFilePath = " ";
    /// <summary>
    /// Taken from PELTELINAutoCADEnvironment.PlotFileExtension at creation; unlike in the plot
    /// classes, this one can be overwritten.
    /// </summary>
    private string plotFileExtension = PELTELINAutoCADEnvironment.PlotFileExtension;
    private DateTime plotFileCreateDate;
    private DateTime plotFileModifiedDate;
    /// <summary>
    /// Text forms kept apart from the DateTime fields; nothing here formats one from the other.
    /// </summary>
    private string plotFileCreateDateStr = "";
    private string plotFileModifiedDateStr = "";
    /// <summary>
    /// The Original fields are held apart from ComponentName, SheetNumber, SheetTitle and
    /// SheetName; this class never copies or compares between them.
    /// </summary>
    private string originalComponentName = " ";
    private string originalSheetNumber = " ";
    private string originalSheetTitle = " ";
    private string originalSheetName = " ";

    private string componentRefId = " ";
    private string componentName = " ";
    private string sheetName = " ";
    private string sheetLayoutName = " ";
    /// <summary>
    /// A string, so CompareTo orders sheets as text: "10" sorts before "9" because '1' precedes
    /// '9'.
    /// </summary>
    private string sheetOrder = " ";
    private string sheetTypeName = " ";
    private string sheetTitle = " ";
    private string sheetNumber = " ";
    private string sheetDescription = " ";
    /// <summary>
    /// These latest revision fields are independent of revisionDataList; adding a revision record
    /// does not update them.
    /// </summary>
    private string latestRevisionNumber = " ";
    private string latestRevisionBy = " ";
    private string latestRevisionDate = " ";
    private string latestRevisionDesc = " ";
    /// <summary>
    /// The three county and FPID slots are plain fields with no numbering logic; an unused slot
    /// keeps its single-space default.
    /// </summary>
    private string county1 = " ";
    private string county2 = " ";
    private string county3 = " ";
    private string designCheckedBy = " ";
    private string designedBy = " ";
    private string drawingCheckedBy = " ";
    private string drawnBy = " ";
    /// <summary>
    /// Text only; nothing here relates it to the signed flag.
    /// </summary>
    private string eSignature = " ";
    private string fPID1 = " ";
    private string fPID2 = " ";
    private string fPID3 = " ";
    private string projectDescription = " ";
    private string roadNumber = " ";
    private string structProjectName = " ";
    /// <summary>
    /// Sheets are plottable by default; every other flag below starts false.
    /// </summary>
    private bool allowPlotting = true;
    private bool markedAsObsolete = false;
    private bool isForeignSheet = false;
    private bool signed = false;
    private bool overPlotted = false;
    /// <summary>
    /// Only stored; no setter in this class raises it when a property changes.
    /// </summary>
    private bool needsSaving = false;
    /// <summary>
    /// Both lists start empty, so callers can add to them without a null check.
    /// </summary>
    private List<ECSO_CustomPropertyBagData> customPropertyBagDataList = new List<ECSO_CustomPropertyBagData>();
    private List<ECSO_RevisionData> revisionDataList = new List<ECSO_RevisionData>();
    //-------------------------------------------------------------------------------------
    #endregion Class Variables
    #region Properties

    public string DstFilePath
    {
      get { return dstFilePath; }
      set { dstFilePath = value; }
    }

    public DateTime DstCreateDate
    {
      get { return dstCreateDate; }
      set { dstCreateDate = value; }
    }

    public DateTime DstModifiedDate
    {
      get { return dstModifiedDate; }
      set { dstModifiedDate = value; }
    }

    public string DwgFilePath
    {
      get { return dwgFilePath; }
      set { dwgFilePath = value; }
    }

    public DateTime DwgCreateDate
    {
      get { return dwgCreateDate; }
      set { dwgCreateDate = value; }
    }

    public DateTime DwgModifiedDate
    {
      get { return dwgModifiedDate; }
      set { dwgModifiedDate = value; }
    }

    public string PlotFilePath
    {
      get { return plotFilePath; }
      set { plotFilePath = value; }
    }

    /// <summary>
    /// Unlike the plot classes, this extension can be overwritten after creation.
    /// </summary>
    public string PlotFileExtension
    {
      get { return plotFileExtension; }
      set { plotFileExtension = value; }
    }

    public DateTime PlotFileCreateDate
    {
      get { return plotFileCreateDate; }
      set { plotFileCreateDate = value; }
    }

    public DateTime PlotFileModifiedDate
    {
      get { return this.plotFileModifiedDate; }
      set { this.plotFileModifiedDate = value; }
    }

    public string PlotFileCreateDateStr
    {
      get { return plotFileCreateDateStr; }
      set { plotFileCreateDateStr = value; }
    }

    public string PlotFileModifiedDateStr
    {
      get { return this.plotFileModifiedDateStr; }
      set { this.plotFileModifiedDateStr = value; }
    }
    //-------------------------------------------------------------------------------------

    public string OriginalComponentName
    {
      get { return originalComponentName; }
      set { originalComponentName = value; }
    }

    public string OriginalSheetName
    {
      get { return originalSheetName; }
      set { originalSheetName = value; }
    }

    public string OriginalSheetTitle
    {
      get { return originalSheetTitle; }
      set { originalSheetTitle = value; }
    }

    public string OriginalSheetNumber
    {
      get { return originalSheetNumber; }
      set { originalSheetNumber = value; }
    }

    //-------------------------------------------------------------------------------------

    //
    // Sheet Attribute Data
    //

    public string ComponentRefId
    {
      get { return componentRefId; }
      set { componentRefId = value; }
    }

    public string ComponentName
    {
      get { return componentName; }
      set { componentName = value; }
    }

    public string SheetName
    {
      get { return sheetName; }
      set { sheetName = value; }
    }

    public string SheetLayoutName
    {
      get { return sheetLayoutName; }
      set { sheetLayoutName = value; }
    }

    public string SheetOrder
    {
      get { return sheetOrder; }
      set { sheetOrder = value; }
    }

    public string SheetTypeName
    {
      get { return sheetTypeName; }
      set { sheetTypeName = value; }
    }

    public string SheetTitle
    {
      get { return sheetTitle; }
      set { sheetTitle = value; }
    }

    public string SheetNumber
    {
      get { return sheetNumber; }
      set { sheetNumber = value; }
    }

    public string SheetDescription
    {
      get { return sheetDescription; }
      set { sheetDescription = value; }
    }


    public string LatestRevisionNumber
    {
      get { return latestRevisionNumber; }
      set { latestRevisionNumber = value; }
    }

    public string LatestRevisionBy
    {
      get { return latestRevisionBy; }
      set { latestRevisionBy = value; }
    }

    public string LatestRevisionDate
    {
      get { return latestRevisionDate; }
      set { latestRevisionDate = value; }
    }

    public string LatestRevisionDesc
    {
      get { return latestRevisionDesc; }
      set { latestRevisionDesc = value; }
    }

    public string County1
    {
      get { return county1; }
      set { county1 = value; }
    }

    public string County2
    {
      get { return county2; }
      set { county2 = value; }
    }

    public string County3
    {
      get { return county3; }
      set { county3 = value; }
    }

    public string DesignCheckedBy
    {
      get { return designCheckedBy; }
      set { designCheckedBy = value; }
    }

    public string DesignedBy
    {
      get { return designedBy; }
      set { designedBy = value; }
    }

    public string DrawingCheckedBy
    {
      get { return drawingCheckedBy; }
      set { drawingCheckedBy = value; }
    }

    public string DrawnBy
    {
      get { return drawnBy; }
      set { drawnBy = value; }
    }

    public string ESignature
    {
      get { return eSignature; }
      set { eSignature = value; }
    }

    public string FPID1
    {
      get { return fPID1; }
      set { fPID1 = value; }
    }

    public string FPID2
    {
      get { return fPID2; }
      set { fPID2 = value; }
    }

    public string FPID3
    {
      get { return fPID3; }
      set { fPID3 = value; }
    }

    public string ProjectDescription
    {
      get { return projectDescription; }
      set { projectDescription = value; }
    }

    public string RoadNumber
    {
      get { return roadNumber; }
      set { roadNumber = value; }
    }

    public string StructProjectName
    {
      get { return structProjectName; }
      set { structProjectName = value; }
    }

    //
    // Custom Data Properties
    //

    public bool AllowPlotting
    {
      get { return allowPlotting; }
      set { allowPlotting = value; }
    }

    public bool MarkedAsObsolete
    {
      get { return markedAsObsolete; }
      set { markedAsObsolete = value; }
    }

    public bool IsForeignSheet
    {
      get { return isForeignSheet; }
      set { isForeignSheet = value; }
    }

    public bool Signed
    {
      get { return signed; }
      set { signed = value; }
    }

    public bool OverPlotted
    {
      get { return overPlotted; }
      set { overPlotted = value; }
    }

    /// <summary>
    /// Whoever changes the sheet must set this; the class never sets it itself.
    /// </summary>
    public bool NeedsSaving
    {
      get { return needsSaving; }
      set { needsSaving = value; }
    }

    /// <summary>
    /// The setter swaps in another list reference; a null value leaves the property null.
    /// </summary>
    public List<ECSO_RevisionData> RevisionDataList 
    {
      get { return revisionDataList; }
      set { revisionDataList = value; }
    }

    public List<ECSO_CustomPropertyBagData> CustomPropertyBagDataList
    {
      get { return customPropertyBagDataList; }
      set { customPropertyBagDataList = value; }
    }
    //-------------------------------------------------------------------------------------
    #endregion Properties

    #region Methods
    //-------------------------------------------------------------------------------------
    public int CompareTo(object obj)
    {
      // The as cast yields null both for a null argument and for any other type, so both throw
      // ArgumentException.
      ECSO_SheetData parm = obj as ECSO_SheetData;
      // Delegates to string.CompareTo, which is culture-sensitive, and throws if this sheet's
      // order is null.
      if (parm != null)
        return this.sheetOrder.CompareTo(parm.sheetOrder);
      else
        throw new ArgumentException("Object is not a ECSO_SheetData");
    }
    //-------------------------------------------------------------------------------------
    #endregion  Methods


  } //end ECSO_SheetData

  #endregion ECSO_SheetData

}
