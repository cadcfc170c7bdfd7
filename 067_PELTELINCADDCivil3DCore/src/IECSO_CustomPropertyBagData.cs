using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// The COM-visible interface of ECSO_CustomPropertyBagData: its public members, the only way COM clients reach the class
  /// (it declares no class interface).
  /// </summary>
  [ComVisible(true)]
  public interface IECSO_CustomPropertyBagData
  {
    string Name { get; set; }
    string Value { get; set; }
  }
}
