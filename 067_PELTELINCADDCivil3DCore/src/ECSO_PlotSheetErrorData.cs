/*
 * Records one failed or reported sheet plot as a flat record. It carries the plot device and media
 * name, sheet set file, drawing, layout, plot file and extension, an error message, a message
 * string and the plotting flag. Values that ECSO_PlotData spreads over nested levels sit side by
 * side here, so one entry can be reported without its parents. Every string starts empty.
 */
using System;



namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// .NET Container class for sheet plot error data
  /// </summary>
  [Serializable]
  public class ECSO_PlotSheetErrorData
  {
    #region Constructors

    /// <summary>
    /// The only constructor takes no arguments, so each field is filled through its setter.
    /// </summary>
    public ECSO_PlotSheetErrorData()
    {
    }

    #endregion Constructors

    #region Class Variables

    private string plotDeviceName = "";
    private string mediaName = "";
    private string sheetSetFilePath = "";
    private string drawingFilePath = "";
    private string sheetLayoutName = "";
    private string plotFilePath = "";
    /// <summary>
    /// Fixed at creation from PELTELINAutoCADEnvironment.PlotFileExtension; there is no setter.
    /// </summary>
    private string plotFileExtension = PELTELINAutoCADEnvironment.PlotFileExtension;
    /// <summary>
    /// Kept apart from messageString; nothing in this class fills or combines either one.
    /// </summary>
    private string errorMessage = "";
    private string messageString = "";
    /// <summary>
    /// Defaults to true, as in ECSO_PlotSheetData.
    /// </summary>
    private bool allowPlotting = true;

    #endregion Class Variables

    #region Properties

    public string PlotDeviceName
    {
      get { return plotDeviceName; }
      set { plotDeviceName = value; }
    }

    public string MediaName
    {
      get { return mediaName; }
      set { mediaName = value; }
    }

    public string SheetSetFilePath
    {
      get { return sheetSetFilePath; }
      set { sheetSetFilePath = value; }
    }

    public string DrawingFilePath
    {
      get { return drawingFilePath; }
      set { drawingFilePath = value; }
    }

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

    public string ErrorMessage
    {
      get { return errorMessage; }
      set { errorMessage = value; }
    }

    public string MessageString
    {
      get { return messageString; }
      set { messageString = value; }
    }

    public bool AllowPlotting
    {
      get { return allowPlotting; }
      set { allowPlotting = value; }
    }

    #endregion Properties

  } //end ECSO_PlotSheetErrorData

} //namespace
