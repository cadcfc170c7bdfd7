using System;



namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// .NET Container class for sheet plot data
  /// </summary>
  [Serializable]
  public class ECSO_PlotSheetData
  {
    #region Constructors

    public ECSO_PlotSheetData()
    {
    }

    public ECSO_PlotSheetData(string sheetLayoutNameIn, string outputFilePathIn, bool allowPlottingIn)
    {
      sheetLayoutName = sheetLayoutNameIn;
      // The output path is stored as PlotFilePath.
      plotFilePath = outputFilePathIn;
      this.allowPlotting = allowPlottingIn;
    }

    #endregion Constructors

    #region Class Variables

    private string sheetLayoutName = "";
    private string plotFilePath = "";
    /// <summary>
    /// Copied from PELTELINAutoCADEnvironment.PlotFileExtension when the object is created and
    /// read-only afterwards, so later changes to that setting do not reach existing objects.
    /// </summary>
    private string plotFileExtension = PELTELINAutoCADEnvironment.PlotFileExtension;
    /// <summary>
    /// Plotting is allowed unless turned off.
    /// </summary>
    private bool allowPlotting = true;

    #endregion Class Variables

    #region Properties

    public string SheetLayoutName
    {
      get { return sheetLayoutName; }
      set { sheetLayoutName = value; }
    }

    public string PlotFilePath
    {
      get { return plotFilePath; }
      set { plotFilePath = value; }
    }

    public string PlotFileExtension
    {
      get { return plotFileExtension; }
    }

    public bool AllowPlotting
    {
      get { return allowPlotting; }
      set { allowPlotting = value; }
    }

    #endregion Properties

  } //end ECSO_PlotSheetData

} //namespace
