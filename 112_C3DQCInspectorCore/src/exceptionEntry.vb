''----------------------------------------------------------------------------------------
''' <summary>
''' A structure that makes it easier to manage exceptions
''' </summary>
Public Structure exceptionEntry
    ''' <summary>
    ''' A structure, so assignments copy it; update the stored copy.
    ''' </summary>
    Public numentries As Integer
    Public description As String
    ''' <summary>
    ''' Set separately; nothing here keeps it matching numentries.
    ''' </summary>
    Public numentriesString As String
End Structure
