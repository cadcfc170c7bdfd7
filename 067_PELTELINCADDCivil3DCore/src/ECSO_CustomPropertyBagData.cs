/*
 * Holds one named custom property as a name and value pair. It is serializable and exposed to COM
 * only through IECSO_CustomPropertyBagData, under a fixed GUID and ProgId. Both fields start as
 * empty strings, not null, and the setters store whatever they are given. Lists of these hang off
 * ECSO_SheetData, ECSO_SheetSetData and ECSO_SubSetData.
 */
using System;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  #region ECSO_CustomPropertyData

  //
  // ECSO_CustomPropertyBagData
  //
  //  .NET Container class for sheet custom properties.
  //
  //  INPUT : None
  //
  //  OUTPUT : None
  //
  [Serializable]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("PELTELIN.CADD.Civil3D.Core.ECSO_CustomPropertyBagData")]
  [Guid("C14B1E5A-5EA3-441C-B26F-CA8116741279")]
  public class ECSO_CustomPropertyBagData: IECSO_CustomPropertyBagData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string propertyName = "";
    private string propertyValue = "";

    //-------------------------------------------------------------------------------------
    #endregion Class Variables

    #region Properties
    //-------------------------------------------------------------------------------------

    public string Name
    {
      get { return propertyName; }
      set { propertyName = value; }
    }

    /// <summary>
    /// The value is stored as plain text; nothing here types, parses or validates it.
    /// </summary>
    public string Value
    {
      get { return propertyValue; }
      set { propertyValue = value; }
    }
    //-------------------------------------------------------------------------------------
    #endregion Properties

  } //end ECSO_CustomPropertyBagData

  #endregion ECSO_CustomPropertyData

}
