Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml.Serialization

''' <summary>
''' The converter's state while its dialog is open: the main form, the conversion rules workbook, the kind of input
''' being processed (a COGO alignment project or roadway designer / template library XML), whether a job runs or is
''' asked to stop, the error log (each entry raises ErrorLogUpdated), and a hash of the data as last loaded or saved,
''' which tells whether the data needs saving.
''' </summary>
Public Class classAppProperties
    Implements IDisposable

    Public Enum PType
        None
        MISAVAN
        IRDITL
    End Enum

    Public Event ErrorLogUpdated(ByVal errMessage As String)

    Private formField As formMain
    Private ReadOnly errorLog As New List(Of String)
    Private savedHash As String = Nothing
    Private savedProject As Object = Nothing

    ''' <summary>The converter's main form, made on first use.</summary>
    Public ReadOnly Property Form As formMain
        Get
            If formField Is Nothing OrElse formField.IsDisposed Then formField = New formMain
            Return formField
        End Get
    End Property

    ''' <summary>The full path of the conversion rules workbook.</summary>
    Public Property ConversionRules As String = ""

    Public Property ProcessingType As PType = PType.None

    Public Property Processing As Boolean = False

    Public Property StopProcessing As Boolean = False

    ''' <summary>The number of errors logged since the logs were last cleared.</summary>
    Public ReadOnly Property Errors As Integer
        Get
            Return errorLog.Count
        End Get
    End Property

    ''' <summary>
    ''' Sets ConversionRules to the standards workbook of the settings (STANDARDS_FILE; a relative path is under
    ''' SOFTWARE_ROOT, or beside the add-in when that is empty). Returns Nothing when the workbook exists, else the reason it cannot be used.
    ''' </summary>
    Public Function getConversionRulesPath() As String
        Dim standardsFile As String = My.Settings.STANDARDS_FILE
        If String.IsNullOrEmpty(standardsFile) Then Return "Conversion rules file not set (STANDARDS_FILE)."
        If Not Path.IsPathRooted(standardsFile) Then
            Dim root As String = My.Settings.SOFTWARE_ROOT
            If String.IsNullOrEmpty(root) Then root = Path.GetDirectoryName(GetType(classAppProperties).Assembly.Location)
            standardsFile = Path.Combine(root, standardsFile)
        End If
        If Not File.Exists(standardsFile) Then Return "Conversion rules file not found - " & standardsFile & "."
        ConversionRules = standardsFile
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the processing type for the job about to run: template library lists are template library (XML) work; else
    ''' the input file decides (.ird/.itl: roadway designer or template library XML; .misavan: a COGO alignment project).
    ''' False when the input file is missing or of another type.
    ''' </summary>
    Public Function Activate(ByVal TemplateLibraryLists As Boolean) As Boolean
        If TemplateLibraryLists Then
            ProcessingType = PType.IRDITL
            Return True
        End If
        Dim inputFile As String = Form.TextBoxInput.Text
        If inputFile = "" OrElse Not File.Exists(inputFile) Then Return False
        Select Case Path.GetExtension(inputFile).ToLower
            Case ".ird", ".itl"
                ProcessingType = PType.IRDITL
            Case ".misavan"
                ProcessingType = PType.MISAVAN
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>Logs the message and raises ErrorLogUpdated.</summary>
    Public Sub Add2Log(ByVal message As String)
        errorLog.Add(message)
        RaiseEvent ErrorLogUpdated(message)
    End Sub

    Public Sub ClearLogs()
        errorLog.Clear()
        ShowErrors(False)
    End Sub

    ''' <summary>Shows the error count and the last error in the form's status bar (ShowLast), or clears it.</summary>
    Public Sub ShowErrors(ByVal ShowLast As Boolean)
        If ShowLast AndAlso errorLog.Count > 0 Then
            Form.ToolStripStatusLabel1.Text = "Errors: " & errorLog.Count & " - " & errorLog(errorLog.Count - 1)
        Else
            Form.ToolStripStatusLabel1.Text = ""
        End If
    End Sub

    ''' <summary>Records the data as loaded or saved (its XML hash; a native project by reference).</summary>
    Public Sub SaveSHAData(ByVal data As Object)
        savedHash = Nothing
        savedProject = Nothing
        If TypeOf data Is InRoads Then
            savedHash = Hash(DirectCast(data, InRoads))
        Else
            savedProject = data
        End If
    End Sub

    ''' <summary>Whether the data in memory differs from the data last loaded or saved.</summary>
    Public Function NeedsSaving() As Boolean
        Select Case ProcessingType
            Case PType.IRDITL
                If InRoadsData Is Nothing Then Return False
                Return Hash(InRoadsData) <> savedHash
            Case PType.MISAVAN
                If AlignmentProject Is Nothing Then Return False
                Return AlignmentProject IsNot savedProject
        End Select
        Return False
    End Function

    Private Shared Function Hash(ByVal data As InRoads) As String
        Using stream As New MemoryStream()
            Dim ser As New XmlSerializer(GetType(InRoads))
            ser.Serialize(stream, data)
            Using sha As SHA256 = SHA256.Create()
                Return Convert.ToBase64String(sha.ComputeHash(stream.ToArray()))
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If formField IsNot Nothing Then formField.Dispose()
        formField = Nothing
    End Sub
End Class
