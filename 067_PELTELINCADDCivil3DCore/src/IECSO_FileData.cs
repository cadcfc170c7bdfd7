using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  /// <summary>
  /// The COM-visible interface of ECSO_FileData: its public members, the only way COM clients reach the class
  /// (it declares no class interface).
  /// </summary>
  [ComVisible(true)]
  public interface IECSO_FileData
  {
    string FileName { get; set; }
    string DirectoryPath { get; set; }
    string Description { get; set; }
    string Type { get; set; }
    DateTime CreateDate { get; set; }
    DateTime ModifiedDate { get; set; }
    void Clear();
  }
}
