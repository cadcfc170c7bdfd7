' Loads, edits and saves a named set of pen definitions through XmlSerializer. PenStyles holds an
' array of PenStylesPen entries, each with color, weight and dash strings plus a name. The shared
' Read overloads build an instance from a stream or a file. Add appends pens one at a time. Write
' sorts the array by name and then serializes it back to disk.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 SerializableAttribute(),  _
 DesignerCategoryAttribute("code"),  _
 XmlTypeAttribute(AnonymousType:=true),  _
 XmlRootAttribute([Namespace]:="", IsNullable:=false)>  _
Public Class PenStyles
    
    Private itemsField() As PenStylesPen
    
    <XmlElementAttribute("Pen", Form:=XmlSchemaForm.Unqualified)>  _
    Public Property Items() As PenStylesPen()
        Get
            Return Me.itemsField
        End Get
        Set
            Me.itemsField = value
        End Set
    End Property
    ''' <summary>
    ''' Current array length, or 0 while no array exists. Add relies on this to find the next free
    ''' slot.
    ''' </summary>
    Private ReadOnly Property Index As Integer
        Get
            If itemsField Is Nothing Then Return 0
            Return itemsField.Length
        End Get
    End Property
    Public Sub Add(p As PenStylesPen)
        ' The new upper bound equals the old length, so the array grows by one. For example, on an
        ' empty set Index is 0, ReDim makes a one-slot array, Index becomes 1, and the pen lands
        ' in slot 0.
        ReDim Preserve itemsField(Index)
        itemsField(Index - 1) = p
    End Sub
    Private Sub Sort()
        ' The SortedList keys entries by name. A duplicate or null name throws, and so does an
        ' unset array in the For Each below; inside Write, the catch turns any of these into a
        ' False result.
        Dim TempList As New SortedList
        For Each p As PenStylesPen In itemsField
            TempList.Add(p.name, p)
        Next
        ' The array is cleared so that Add rebuilds it from length 0 in key order.
        itemsField = Nothing
        For Each de As DictionaryEntry In TempList
            Add(CType(de.Value, PenStylesPen))
        Next
    End Sub

    Private Shared Function SafeReaderSettings() As XmlReaderSettings
        Dim Settings As New XmlReaderSettings()
        ' DTDs make the reader throw, and with no resolver nothing external is fetched while
        ' parsing.
        Settings.DtdProcessing = DtdProcessing.Prohibit
        Settings.XmlResolver = Nothing
        Return Settings
    End Function
    
    Public Shared Function Read(InputStream As Stream) As PenStyles
        Try
            Dim InputSerializer As New XmlSerializer(GetType(PenStyles))
            ' The reader leaves the caller's stream open, so the caller still owns and disposes
            ' it.
            Using InputReader As XmlReader = XmlReader.Create(InputStream, SafeReaderSettings())
                Return CType(InputSerializer.Deserialize(InputReader), PenStyles)
            End Using
        Catch ex As Exception
            WriteLog("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
        ' Reached only after a logged failure, so callers must check for Nothing.
        Return Nothing
    End Function
    Public Shared Function Read(InputName As String) As PenStyles
        Try
            Using InputStream = New FileStream(InputName, FileMode.Open, FileAccess.Read)
                Dim InpitSerializer As New XmlSerializer(GetType(PenStyles))
                Using InputReader As XmlReader = XmlReader.Create(InputStream, SafeReaderSettings())
                    Return CType(InpitSerializer.Deserialize(InputReader), PenStyles)
                End Using
            End Using
        Catch fileEx As FileNotFoundException
            WriteLog("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & fileEx.Message, True)
        Catch ex As Exception
            WriteLog("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
        Return Nothing
    End Function
    Public Function Write(OutputName As String) As Boolean
        Try
            ' Sorting happens before serializing, so the saved file is ordered by name. The
            ' in-memory order also stays changed afterwards.
            Sort()
            ' Passing False overwrites any existing file instead of appending.
            Using OutputStream As New StreamWriter(OutputName, False)
                Dim Serializer As New XmlSerializer(GetType(PenStyles))
                Serializer.Serialize(OutputStream, Me)
                WriteLog("Configurable Pen Styles saved to " & OutputName, True)
                frmMain.ToolStripStatusLabel1.Text = "Configurable Pen Styles saved to " & OutputName
            End Using
            ' True only once serialization has finished and the writer has been closed.
            Return True
        Catch uaEx As UnauthorizedAccessException
            WriteLog("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & uaEx.Message, True)
        Catch ex As Exception
            WriteLog("Exception in: " & MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
        Return False
    End Function
End Class

<GeneratedCodeAttribute("xsd", "4.0.30319.17929"),  _
 SerializableAttribute(),  _
 DesignerCategoryAttribute("code"),  _
 XmlTypeAttribute(AnonymousType:=true)>  _
Public Class PenStylesPen
    
    Private colorField As String
    
    Private weightField As String
    
    Private dashField As String
    
    Private nameField As String
    
    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create pens while reading.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(_name As String, _color As String, _weight As String, _dash As String)
        nameField = _name
        colorField = _color
        weightField = _weight
        dashField = _dash
    End Sub
    <XmlElementAttribute(Form:=XmlSchemaForm.Unqualified)>  _
    Public Property color() As String
        Get
            Return Me.colorField
        End Get
        Set
            Me.colorField = value
        End Set
    End Property
    
    <XmlElementAttribute(Form:=XmlSchemaForm.Unqualified)>  _
    Public Property weight() As String
        Get
            Return Me.weightField
        End Get
        Set
            Me.weightField = value
        End Set
    End Property
    
    <XmlElementAttribute(Form:=XmlSchemaForm.Unqualified)>  _
    Public Property dash() As String
        Get
            Return Me.dashField
        End Get
        Set
            Me.dashField = value
        End Set
    End Property
    
    ''' <summary>
    ''' Serialized as an XML attribute rather than a child element. It is the key that Sort orders
    ''' and deduplicates on.
    ''' </summary>
    <XmlAttributeAttribute()>  _
    Public Property name() As String
        Get
            Return Me.nameField
        End Get
        Set
            Me.nameField = value
        End Set
    End Property
    
End Class
