/*
 * Describes a managed file: its name, directory, description, type and creation and modification
 * times. It is serializable and COM-visible through IECSO_FileData. ECSO_SheetSetData derives from
 * it and overrides Clear, calling this version last. String fields start empty, while the two
 * DateTime fields hold DateTime.MinValue until set.
 */
using System;
using System.Runtime.InteropServices;


namespace PELTELIN.CADD.Civil3D.Core
{
  #region ECSO_FileData

  //
  // ECSO_FileData
  //
  //  Class describing the common characteristics of an ECSO managed file.
  //
  //  INPUT : None
  //
  //  OUTPUT : None
  //
  [Serializable]
  [ClassInterface(ClassInterfaceType.None)]
  [ProgId("PELTELIN.CADD.Civil3D.Core.ECSO_FileData")]
  [Guid("40EC3EFE-BA78-4FD8-AB53-7FAF323E1957")]
  public class ECSO_FileData: IECSO_FileData
  {
    #region Constructors
    //-------------------------------------------------------------------------------------

    #endregion Constructors

    #region Class Variables
    //-------------------------------------------------------------------------------------

    private string fileName = "";
    private string directoryPath = "";
    private string description = "";
    private string type = "";
    /// <summary>
    /// Left at DateTime.MinValue until a caller sets it; Clear does not reset it.
    /// </summary>
    private DateTime createDate;
    /// <summary>
    /// Like createDate, Clear leaves this unchanged.
    /// </summary>
    private DateTime modifiedDate;

    //-------------------------------------------------------------------------------------
    #endregion Class Variables

    #region Properties

    public string FileName
    {
      get { return fileName; }
      set { fileName = value; }
    }

    public string DirectoryPath
    {
      get { return directoryPath; }
      set { directoryPath = value; }
    }

    public string Description
    {
      get { return description; }
      set { description = value; }
    }

    public string Type
    {
      get { return type; }
      set { type = value; }
    }

    public DateTime CreateDate
    {
      get { return createDate; }
      set { createDate = value; }
    }

    public DateTime ModifiedDate
    {
      get { return modifiedDate; }
      set { modifiedDate = value; }
    }

    //-------------------------------------------------------------------------------------
    #endregion Properties

    #region Methods
    //-------------------------------------------------------------------------------------

    public virtual void Clear()
    {
      // Only the four string fields are reset to empty; createDate and modifiedDate keep their
      // values, so a cleared object still reports the old dates.
      this.directoryPath = "";
      this.fileName = "";
      this.type = "";
      this.description = "";
    }

    //-------------------------------------------------------------------------------------
    #endregion Methods
  } //end ECSO_FileData

  #endregion ECSO_FileData
}
