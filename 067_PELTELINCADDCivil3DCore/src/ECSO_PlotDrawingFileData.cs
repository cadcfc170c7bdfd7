/*
 * Holds one drawing file path and the sheets to plot from it. Equality and hashing use only the
 * path, so two objects with the same path but different sheet lists count as equal. That lets
 * List.Contains or a dictionary key treat each drawing once. A null path makes Equals and
 * GetHashCode throw.
 */
using System;
using System.Collections.Generic;



namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// .NET Container class for drawing file plot data
  /// </summary>
  [Serializable]
  public class ECSO_PlotDrawingFileData
  {
    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string drawingFilePath = "";
    private List<ECSO_PlotSheetData> plotSheetDataList = new List<ECSO_PlotSheetData>();

    //-------------------------------------------------------------------------------------
    #endregion Class Variables

    #region Constructors
    //-------------------------------------------------------------------------------------

    public ECSO_PlotDrawingFileData(string drawingFilePathIn)
    {
      this.drawingFilePath = drawingFilePathIn;
    }

    public ECSO_PlotDrawingFileData(string drawingFilePathIn, List<ECSO_PlotSheetData> plotSheetDataListIn)
    {
      this.drawingFilePath = drawingFilePathIn;
      // The caller's list is stored by reference, not copied.
      this.plotSheetDataList = plotSheetDataListIn;
    }

    //-------------------------------------------------------------------------------------
    #endregion Constructors

    #region Properties
    //-------------------------------------------------------------------------------------

    public string DrawingFilePath
    {
      get { return drawingFilePath; }
      set { drawingFilePath = value; }
    }

    public List<ECSO_PlotSheetData> PlotSheetDataList
    {
      get { return plotSheetDataList; }
      set { plotSheetDataList = value; }
    }

    //-------------------------------------------------------------------------------------
    #endregion Properties


    public override bool Equals(object obj)
    {
      if (obj == null)
        return false;

      // Exact runtime type match, so an instance of a derived type never equals a base instance.
      if (this.GetType() != obj.GetType())
        return false;

      ECSO_PlotDrawingFileData o = (ECSO_PlotDrawingFileData)obj;

      // string.Equals(string) is ordinal and case-sensitive, so C:\A.DWG and c:\a.dwg are
      // different drawings here.
      if (!(drawingFilePath.Equals(o.drawingFilePath)))
        return false;

      return true;
    }

    public override int GetHashCode()
    {
      // Hashes the same single field Equals compares, keeping equal objects in the same hash
      // bucket.
      return this.drawingFilePath.GetHashCode();
    }

    //-------------------------------------------------------------------------------------

  } //end ECSO_PlotDrawingFileData

} //namespace
