' Plain data holders for QC results. clsFileError carries per-file counts and flags.
' clsEntityErrorList maps DLong element IDs to clsEntityError records describing each element's
' offending layer, color, weight, line type and model.
Option Explicit On
Option Strict On

Imports MicroStationDGN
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
    ''' Not created here, so it stays Nothing until a caller assigns a dictionary.
    ''' </summary>
    Public fileExceptions As Dictionary(Of String, exceptionEntry)
    Public isCriticalFile As Boolean = False
    Public fileHash As String = String.Empty
    ''' <summary>
    ''' Defaults to True, so a file counts as correctly placed unless something sets this False.
    ''' </summary>
    Public isFileInCorrectFolder As Boolean = True
    Public isFileInCorrectFolderDetail As Boolean = True
End Class

Public Class clsEntityErrorList
    Public entErrors As Dictionary(Of DLong, clsEntityError)
    Public Sub New()
        ' Built in the constructor, so a new list can be added to without a Nothing check.
        entErrors = New Dictionary(Of DLong, clsEntityError)
    End Sub
End Class

Public Class clsEntityError
    Public objType As String = ""
    Public invalidlayer As String = ""
    Public invalidColor As String = ""
    Public invalidWeight As String = ""
    Public invalidLineType As String = ""
    Public model As String = ""
    Public featureName As String = ""
    Public featureDefinition As String = ""
    Public isCellSubElement As Boolean = False
End Class
