''' <summary>
''' Pairs a set of numbered keys with display titles kept at matching positions in a parallel string
''' array.
''' </summary>
Module modTitleKeys

    ''' <summary>
    ''' Members take the default values 0 through 24 in declared order, so inserting or reordering
    ''' one shifts every later value and needs the same change in Titles.
    ''' </summary>
    Public Enum TK
        Missing_Folders
        Non_Standard_Folder_Names
        Invalid_Folder_Names
        Directory_Structure
        Required_ED_Files
        SheetNDX_Files
        Invalid_File_Names
        Duplicate_File_Names
        Duplicate_File_Data
        Miscellaneous
        Project_Files
        Non_Standard_File_Names
        Quality_Control_Reports
        Critical_Files
        Design_Attributes
        MicroStation_Files
        Sheet_Info
        Manifest_Files
        Signature_Files
        Disk_Files
        Index_Files
        Not_Signed_or_Sealed_Files
        Pedds_Files
        File_Search
        Reports
    End Enum

    ''' <summary>
    ''' Entry n is the title for the key whose value is n, e.g. TK.Required_ED_Files is 4 and
    ''' Titles(4) is "Required Files", so both lists must keep 25 entries in step.
    ''' </summary>
    Public Titles() As String = _
    {"Missing Folders", "Non-Standard Folder Names", "Invalid Folder Names", _
      "Directory Structure", "Required Files", "SheetNDX Files", _
    "Invalid File Names and File Size Warnings", "Duplicate File Names", _
    "Duplicate File Data", "Miscellaneous", "Project Files", _
    "Non-Standard File Names", "Quality Control Reports", _
    "Critical Files", "Design Attributes", "MicroStation Files", "Sheet Info", _
    "Manifest Files", "Signature Files", "Disk Files", "Index Files", _
    "Not Signed or Sealed Files", "Pedds Files", "File Search", "Reports"}


End Module
