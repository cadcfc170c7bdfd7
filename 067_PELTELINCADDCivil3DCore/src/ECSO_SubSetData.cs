/*
 * Holds one subset of a sheet set: a name, a description, nested subsets, the sheets in it and
 * custom properties. Nesting a list of its own type lets subsets form a tree of any depth below
 * ECSO_SheetSetData. Equality uses only name and description, compared ordinally and
 * case-sensitively, so child subsets, sheets and properties are ignored. GetHashCode combines the
 * same two fields, so equal subsets always hash alike.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  #region ECSO_SubSetData

  //
  // ECSO_SubSetData
  //
  //  Container class for sheet set subset data.
  //
  //  INPUT : None
  //
  //  OUTPUT : None
  //
  [Serializable]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("PELTELIN.CADD.Civil3D.Core.ECSO_SubSetData")]
  [Guid("AAA1E1B6-E308-411C-AA10-F7DAF1B504C3")]
  public class ECSO_SubSetData : IECSO_SubSetData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string subSetName = "";
    private string subSetDescription = "";
    /// <summary>
    /// Each child is another ECSO_SubSetData, giving recursion with no depth limit.
    /// </summary>
    private List<ECSO_SubSetData> subSetDataList = new List<ECSO_SubSetData>();
    private List<ECSO_SheetData> sheetDataList = new List<ECSO_SheetData>();
    /// <summary>
    /// Exposed as CustomSheetSetProperties, not CustomPropertyBagDataList as on the sheet and sheet
    /// set classes.
    /// </summary>
    private List<ECSO_CustomPropertyBagData> customSheetSetProperties = new List<ECSO_CustomPropertyBagData>();

    //-------------------------------------------------------------------------------------
    #endregion Class Variables
    #region Public Properties
    //-------------------------------------------------------------------------------------

    public string SubSetName
    {
      get { return subSetName; }
      set { subSetName = value; }
    }

    public string SubSetDescription
    {
      get { return subSetDescription; }
      set { subSetDescription = value; }
    }

    public List<ECSO_SubSetData> SubSetDataList
    {
      get { return subSetDataList; }
      set { subSetDataList = value; }
    }

    public List<ECSO_SheetData> SheetDataList
    {
      get { return sheetDataList; }
      set { sheetDataList = value; }
    }

    public List<ECSO_CustomPropertyBagData> CustomSheetSetProperties
    {
      get { return customSheetSetProperties; }
      set { customSheetSetProperties = value; }
    }
    #endregion

    //-------------------------------------------------------------------------------------

    public override bool Equals(object obj)
    {
      if (obj == null)
        return false;

      // Requires the exact runtime type, so a derived subset never equals a base one.
      if (this.GetType() != obj.GetType())
        return false;

      ECSO_SubSetData o = (ECSO_SubSetData)obj;

      // Ordinal, case-sensitive comparison; a null name on this object throws.
      if (!(subSetName.Equals(o.subSetName)))
        return false;

      // Reads the other object's description through its property; the comparison is the same
      // ordinal one.
      if (!(subSetDescription.Equals(o.SubSetDescription)))
        return false;

      return true;
    }

    public override int GetHashCode()
    {
      // XOR is symmetric, so name "A" with description "B" hashes the same as name "B" with
      // description "A", and equal name and description give 0; Equals still tells such subsets
      // apart.
      return this.SubSetName.GetHashCode() ^ this.SubSetDescription.GetHashCode();
    }

  } //end ECSO_SubSetData

  #endregion ECSO_SubSetData

}
