Imports Autodesk.AutoCAD.DatabaseServices
''' <summary>
''' Per-file summary. Both folder checks start True, so a file counts as correctly placed until a
''' check clears them.
''' </summary>
Public Class clsFileError
    Public percent As Integer
    Public numErrors As Integer
    Public numEntities As Integer
    Public inValidLayersPresent As Boolean = False
    Public inValidFilename As Boolean = False
    Public ruleFilename As String
    Public lastModifiedDate As String
    Public lastSavedBy As String
    ''' <summary>
    ''' Not created here, so a dictionary must be assigned before use.
    ''' </summary>
    Public fileExceptions As Dictionary(Of String, exceptionEntry)
    Public isCriticalFile As Boolean = False
    Public fileHash As String = String.Empty
    Public isFileInCorrectFolder As Boolean = True
    Public isFileInCorrectFolderDetail As Boolean = True
End Class

Public Class clsEntityErrorList
    ''' <summary>
    ''' One entry per entity, keyed by its ObjectId; Dictionary.Add throws on a repeated key.
    ''' </summary>
    Public entErrors As Dictionary(Of ObjectId, clsEntityError)
    Public Sub New()
        entErrors = New Dictionary(Of ObjectId, clsEntityError)
    End Sub
End Class

Public Class clsEntityError
    Public objType As String = ""
    Public invalidlayer As String = ""
    Public invalidColor As String = ""
    Public invalidWeight As String = ""
    Public invalidLineType As String = ""
    Public model As String = ""
    ''' <summary>
    ''' The entity's layer as found, shown in the grid's hidden actual-layer column.
    ''' </summary>
    Public layer As String = ""
    Public isCellSubElement As Boolean = False
End Class
