/*
 * Holds the data of one sheet set file by extending ECSO_FileData with three lists: subsets,
 * top-level sheets and custom properties. Subsets nest further subsets and sheets, so the whole
 * sheet set forms a tree rooted here. It is serializable and COM-visible through
 * IECSO_SheetSetData. Clear empties the three lists in place and then lets the base class reset
 * the file strings.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  #region ECSO_SheetSetData

  //
  // ECSO_SheetSetData
  //
  //  Container class for sheet set file data.
  //
  //  INPUT : None
  //
  //  OUTPUT : None
  //
  [Serializable]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("PELTELIN.CADD.Civil3D.Core.ECSO_SheetSetData")]
  [Guid("2B816DC7-00E8-46B0-94C3-01CAB30EC92E")]
  public class ECSO_SheetSetData : ECSO_FileData, IECSO_SheetSetData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private List<ECSO_SubSetData> subSetDataList = new List<ECSO_SubSetData>();
    /// <summary>
    /// Only sheets directly under the set live here; sheets inside subsets live in each
    /// ECSO_SubSetData.
    /// </summary>
    private List<ECSO_SheetData> sheetDataList = new List<ECSO_SheetData>();
    private List<ECSO_CustomPropertyBagData> customPropertyBagDataList = new List<ECSO_CustomPropertyBagData>();

    //-------------------------------------------------------------------------------------
    #endregion Class Variables
    #region Public Properties
    //-------------------------------------------------------------------------------------

    public List<ECSO_SubSetData> SubSetDataList
    {
      get { return subSetDataList; }
      set { subSetDataList = value; }
    }
    //-------------------------------------------------------------------------------------

    public List<ECSO_SheetData> SheetDataList
    {
      get { return sheetDataList; }
      set { sheetDataList = value; }
    }
    //-------------------------------------------------------------------------------------

    public List<ECSO_CustomPropertyBagData> CustomPropertyBagDataList
    {
      get { return customPropertyBagDataList; }
      set { customPropertyBagDataList = value; }
    }
    //-------------------------------------------------------------------------------------


    #endregion
    public override void Clear()
    {
      // Lists are emptied in place, so a list also held elsewhere, such as one assigned through a
      // setter, is emptied there too; a null list here throws.
      this.sheetDataList.Clear();
      this.subSetDataList.Clear();
      this.customPropertyBagDataList.Clear();
      // Runs last and resets only the file strings; the inherited create and modified dates
      // survive Clear.
      base.Clear();
    }
  } //end ECSO_SheetSetData

  #endregion ECSO_SheetSetData

}
