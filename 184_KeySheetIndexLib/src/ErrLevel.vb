''' <summary>
''' Ranks load outcomes, with higher values more severe and OK at zero.
''' </summary>
Public Enum ErrLevel
    Critical = 2
    Warning = 1
    OK = 0
End Enum
