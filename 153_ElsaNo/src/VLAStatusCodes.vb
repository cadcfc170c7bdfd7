''' <summary>
''' Status numbers the subassemblies record as corridor errors.
''' </summary>
Public Enum VLAStatusCodes
    SliverFailure = 1
End Enum
