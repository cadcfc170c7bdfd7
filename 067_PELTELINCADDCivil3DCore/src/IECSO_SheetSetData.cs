using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// The COM-visible interface of ECSO_SheetSetData: its public members, the only way COM clients reach the class
  /// (it declares no class interface).
  /// </summary>
  [ComVisible(true)]
  public interface IECSO_SheetSetData
  {
    List<ECSO_SubSetData> SubSetDataList { get; set; }
    List<ECSO_SheetData> SheetDataList { get; set; }
    List<ECSO_CustomPropertyBagData> CustomPropertyBagDataList { get; set; }
  }
}
