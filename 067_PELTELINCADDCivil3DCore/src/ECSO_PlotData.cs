/*
 * Top level of a plot job tree, pairing a plot device name and a media name with a list of sheet
 * set files. Each ECSO_PlotSheetSetFileData holds drawing files, and each ECSO_PlotDrawingFileData
 * holds sheets. The first constructor keeps the default empty list. The second stores the caller's
 * list itself, so later changes made through either reference are seen by both.
 */
using System;
using System.Collections.Generic;



namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// .NET Container class for multiple sheet sets file data
  /// </summary>
  [Serializable]
  public class ECSO_PlotData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    public ECSO_PlotData(string plotDeviceNameIn, string mediaNameIn)
    {
      this.plotDeviceName = plotDeviceNameIn;
      this.mediaName = mediaNameIn;
    }

    public ECSO_PlotData(string plotDeviceNameIn, string mediaNameIn, List<ECSO_PlotSheetSetFileData> plotSheetSetFileDataListIn)
    {
      this.plotDeviceName = plotDeviceNameIn;
      this.mediaName = mediaNameIn;
      // The reference is stored, not copied; a null argument leaves PlotSheetSetFileDataList null.
      this.plotSheetSetFileDataList = plotSheetSetFileDataListIn;
    }

    //-------------------------------------------------------------------------------------
    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string plotDeviceName = "";
    private string mediaName = "";
    /// <summary>
    /// The default empty list means the two-argument constructor yields an object that can be added
    /// to at once.
    /// </summary>
    private List<ECSO_PlotSheetSetFileData> plotSheetSetFileDataList = new List<ECSO_PlotSheetSetFileData>();

    //-------------------------------------------------------------------------------------
    #endregion Class Variables

    #region Properties
    //-------------------------------------------------------------------------------------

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

    public List<ECSO_PlotSheetSetFileData> PlotSheetSetFileDataList
    {
      get { return plotSheetSetFileDataList; }
      set { plotSheetSetFileDataList = value; }
    }

    //-------------------------------------------------------------------------------------
    #endregion Properties

  } //end ECSO_PlotData

} //namespace
