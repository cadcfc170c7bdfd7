/*
 * Gathers the per-sheet error records of a plot run into one list. The list is the only state and
 * starts empty. The setter can replace it with another list or with null.
 */
using System;
using System.Collections.Generic;



namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// .NET Container class for plot error data
  /// </summary>
  [Serializable]
  public class ECSO_PlotErrorData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    public ECSO_PlotErrorData()
    {
    }

    //-------------------------------------------------------------------------------------
    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private List<ECSO_PlotSheetErrorData> plotSheetErrorDataList = new List<ECSO_PlotSheetErrorData>();

    //-------------------------------------------------------------------------------------
    #endregion Class Variables

    #region Properties
    //-------------------------------------------------------------------------------------

    public List<ECSO_PlotSheetErrorData> PlotSheetErrorDataList
    {
      // Replacing the list drops every record collected so far from this object.
      get { return plotSheetErrorDataList; }
      set { plotSheetErrorDataList = value; }
    }

    //-------------------------------------------------------------------------------------
    #endregion Properties

  } //end ECSO_PlotErrorData

} //namespace
