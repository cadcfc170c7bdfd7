using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// The COM-visible interface of ECSO_RevisionData: its public members, the only way COM clients reach the class
  /// (it declares no class interface).
  /// </summary>
  [ComVisible(true)]
  public interface IECSO_RevisionData
  {
    string RevisionNumber { get; set; }
    string RevisionBy { get; set; }
    string RevisionDate { get; set; }
    string RevisionDesc { get; set; }
  }
}
