/*
 * Holds one revision entry of a sheet: number, author, date and description, all as strings that
 * start empty. The date is text, not DateTime, so nothing parses, checks or orders it.
 * ECSO_SheetData keeps a list of these alongside separate LatestRevision fields that nothing here
 * keeps in step.
 */
using System;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  #region ECSO_RevisionData

  //
  // ECSO_RevisionData
  //
  //  .NET Container class for sheet revision data.
  //
  //  INPUT : None
  //
  //  OUTPUT : None
  //
  [Serializable]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("PELTELIN.CADD.Civil3D.Core.ECSO_RevisionData")]
  [Guid("D13A9830-6756-4DF2-A162-96346D300102")]
  public class ECSO_RevisionData : IECSO_RevisionData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string revisionNumber = "";
    /// <summary>
    /// Free text; no format is enforced.
    /// </summary>
    private string revisionBy = "";
    /// <summary>
    /// Stored as text, so comparing two dates compares strings, not points in time.
    /// </summary>
    private string revisionDate = "";
    private string revisionDesc = "";

    //-------------------------------------------------------------------------------------
    #endregion Class Variables

    #region Properties
    //-------------------------------------------------------------------------------------

    public string RevisionNumber
    {
      get { return revisionNumber; }
      set { revisionNumber = value; }
    }

    public string RevisionBy
    {
      get { return revisionBy; }
      set { revisionBy = value; }
    }

    public string RevisionDate
    {
      get { return revisionDate; }
      set { revisionDate = value; }
    }

    public string RevisionDesc
    {
      get { return revisionDesc; }
      set { revisionDesc = value; }
    }
    //-------------------------------------------------------------------------------------
    #endregion Properties

  } //end ECSO_RevisionData

  #endregion ECSO_RevisionData

}
