' Maps an XML document with an InRoads root element onto objects through XmlSerializer. The root
' holds arrays of RoadwayDesigner and TemplateLibrary child elements plus several root attributes
' kept as raw strings. read builds and returns a new instance from a file instead of filling the
' one it is called on, and Write serializes the current instance back to disk. Both methods log
' failures through AppProperties.Add2Log and report them by return value rather than by throwing.
' Dispose clears the references to the two child arrays.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.IO
Imports System.Reflection.MethodBase


<System.SerializableAttribute(), _
 System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "4.0.30319.17929"), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class InRoads
    Implements IDisposable

    Private templateLibraryField() As InRoadsTemplateLibrary

    Private roadwayDesignerField() As InRoadsRoadwayDesigner

    Private productNameField As String

    Private productVersionField As String

    Private outputGridScaleFactorField As String

    Private inputGridScaleFactorField As String

    Private linearUnitsField As String

    Private angularUnitsField As String

    Private commandNameField As String

    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' The fields of Me are never touched, so callers must use the returned object. A missing file,
    ''' malformed XML or a document that does not match this class returns Nothing, so every caller
    ''' must check for it.
    ''' </summary>
    Function read(ByVal filename As String) As InRoads
        Try
            Using reader As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read)
                Dim ser As XmlSerializer = New XmlSerializer(GetType(InRoads))
                Dim settings As New XmlReaderSettings()
                ' Ignoring DTDs and using no resolver means a DOCTYPE declaration is skipped and
                ' external entities are neither fetched nor expanded.
                settings.DtdProcessing = DtdProcessing.Ignore
                settings.XmlResolver = Nothing
                Using xmlReader As XmlReader = XmlReader.Create(reader, settings)
                    Dim _irdsettings As InRoads = CType(ser.Deserialize(xmlReader), _
                        InRoads)
                    Return _irdsettings
                End Using
            End Using
        Catch ex As System.IO.FileNotFoundException
            ' A missing file is logged the same way as any other failure below.
            AppProperties.Add2Log("Exception in: " & GetCurrentMethod.Name & " Reason: " & ex.Message)
        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
        ' Reached only after one of the handlers above has logged an exception.
        Return Nothing
    End Function

    Function Write(ByVal filename As String) As Boolean

        Try
            ' Passing False for append truncates an existing file, so the output replaces its
            ' previous content instead of being added to the end.
            Using writer As StreamWriter = New StreamWriter(filename, False)
                Dim ser As XmlSerializer = New XmlSerializer(GetType(InRoads))
                ser.Serialize(writer, Me)
            End Using
            ' True is returned only after the Using block has closed the writer, so the serialized
            ' text has been flushed to the file.
            Return True
        Catch ex1 As UnauthorizedAccessException
            AppProperties.Add2Log("Exception in: " & GetCurrentMethod.Name & " Reason: " & ex1.Message)
            Return False
        Catch ex As Exception
            AppProperties.Add2Log("Exception in: " & GetCurrentMethod.Name & " Reason: " & ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' With XmlElement on an array and no wrapper element, each array item is written as its own
    ''' RoadwayDesigner element directly under the root, and read back the same way.
    ''' </summary>
    <System.Xml.Serialization.XmlElementAttribute("RoadwayDesigner", Form:=XmlSchemaForm.Unqualified)> _
    Public Property RoadwayDesigner() As InRoadsRoadwayDesigner()
        Get
            Return Me.roadwayDesignerField
        End Get
        Set(ByVal value As InRoadsRoadwayDesigner())
            Me.roadwayDesignerField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("TemplateLibrary", Form:=XmlSchemaForm.Unqualified)> _
    Public Property TemplateLibrary() As InRoadsTemplateLibrary()
        Get
            Return Me.templateLibraryField
        End Get
        Set(ByVal value As InRoadsTemplateLibrary())
            Me.templateLibraryField = value
        End Set
    End Property

    ''' <summary>
    ''' Root attributes are held as strings with no parsing, so values such as the grid scale
    ''' factors and unit names round-trip exactly as written in the file.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property productName() As String
        Get
            Return Me.productNameField
        End Get
        Set(ByVal value As String)
            Me.productNameField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property productVersion() As String
        Get
            Return Me.productVersionField
        End Get
        Set(ByVal value As String)
            Me.productVersionField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property outputGridScaleFactor() As String
        Get
            Return Me.outputGridScaleFactorField
        End Get
        Set(ByVal value As String)
            Me.outputGridScaleFactorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property inputGridScaleFactor() As String
        Get
            Return Me.inputGridScaleFactorField
        End Get
        Set(ByVal value As String)
            Me.inputGridScaleFactorField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property linearUnits() As String
        Get
            Return Me.linearUnitsField
        End Get
        Set(ByVal value As String)
            Me.linearUnitsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property angularUnits() As String
        Get
            Return Me.angularUnitsField
        End Get
        Set(ByVal value As String)
            Me.angularUnitsField = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property commandName() As String
        Get
            Return Me.commandNameField
        End Get
        Set(ByVal value As String)
            Me.commandNameField = value
        End Set
    End Property

#Region "IDisposable Support"
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls harmless. It is set even when disposing is False, although
        ' the fields are then left in place.
        If Not Me.disposedValue Then
            If disposing Then
                Me.templateLibraryField = Nothing
                Me.roadwayDesignerField = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' This class declares no finalizer, so suppressing finalization only has an effect for a
        ' derived class that adds one.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
