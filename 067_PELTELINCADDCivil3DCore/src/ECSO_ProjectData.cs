/*
 * Top of the project data tree: a list of sheet sets and a highest revision number. It is
 * serializable and COM-visible through IECSO_ProjectData. Nothing here derives the highest
 * revision number from the sheets' revision records; it stays 0 until a caller sets it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  #region ECSO_ProjectData

  //
  // ECSO_ProjectData
  //
  //  .NET Container class for project file data.
  //
  //  INPUT : None
  //
  //  OUTPUT : None
  //
  [Serializable]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("PELTELIN.CADD.Civil3D.Core.ECSO_ProjectData")]
  [Guid("F141E883-AF72-4018-85AB-420DA97618D9")]
  public class ECSO_ProjectData : IECSO_ProjectData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private int highestRevisionNumber;
    /// <summary>
    /// Starts empty; the setter replaces it wholesale, including with null.
    /// </summary>
    private List<ECSO_SheetSetData> sheetSetDataList = new List<ECSO_SheetSetData>();

    //-------------------------------------------------------------------------------------
    #endregion Class Variables
    #region Public Properties
    //-------------------------------------------------------------------------------------

    public int HighestRevisionNumber
    {
      // An int here, whereas ECSO_RevisionData keeps revision numbers as strings, so a caller must
      // convert between them.
      get { return highestRevisionNumber; }
      set { highestRevisionNumber = value; }
    }
    //-------------------------------------------------------------------------------------

    public List<ECSO_SheetSetData> SheetSetDataList
    {
      get { return sheetSetDataList; }
      set { sheetSetDataList = value; }
    }
    #endregion
    //-------------------------------------------------------------------------------------
  } //end ECSO_ProjectData

  #endregion ECSO_ProjectData

}
