/*
 * Middle level of the plot job tree: one sheet set file path and the drawings to plot from it. It
 * does not override Equals, so two instances with the same path are still different objects,
 * unlike ECSO_PlotDrawingFileData. The two-argument constructor stores the caller's list by
 * reference.
 */
using System;
using System.Collections.Generic;



namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// .NET Container class for sheet set file plot data
  /// </summary>
  [Serializable]
  public class ECSO_PlotSheetSetFileData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    public ECSO_PlotSheetSetFileData(string sheetSetFilePathIn)
    {
      this.sheetSetFilePath = sheetSetFilePathIn;
    }

    public ECSO_PlotSheetSetFileData(string sheetSetFilePathIn, List<ECSO_PlotDrawingFileData> plotDrawingFileDataListIn)
    {
      this.sheetSetFilePath = sheetSetFilePathIn;
      // No copy is made; a null argument leaves PlotDrawingFileDataList null.
      this.plotDrawingFileDataList = plotDrawingFileDataListIn;
    }

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string sheetSetFilePath = "";
    /// <summary>
    /// Starts empty so the one-argument constructor still gives a list ready for drawings.
    /// </summary>
    private List<ECSO_PlotDrawingFileData> plotDrawingFileDataList = new List<ECSO_PlotDrawingFileData>();

    //-------------------------------------------------------------------------------------
    #endregion Class Variables

    #region Properties
    //-------------------------------------------------------------------------------------

    public string SheetSetFilePath
    {
      get { return sheetSetFilePath; }
      set { sheetSetFilePath = value; }
    }

    public List<ECSO_PlotDrawingFileData> PlotDrawingFileDataList
    {
      get { return plotDrawingFileDataList; }
      set { plotDrawingFileDataList = value; }
    }

    //-------------------------------------------------------------------------------------
    #endregion Properties

  } //end ECSO_PlotSheetSetFileData

} //namespace
