using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// The COM-visible interface of ECSO_ProjectData: its public members, the only way COM clients reach the class
  /// (it declares no class interface).
  /// </summary>
  [ComVisible(true)]
  public interface IECSO_ProjectData
  {
    int HighestRevisionNumber { get; set; }
    List<ECSO_SheetSetData> SheetSetDataList { get; set; }
  }
}
