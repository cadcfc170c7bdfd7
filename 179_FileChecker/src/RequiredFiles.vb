' Describes a list of required files, each with a name, an index flag and dependency names, read
' from XML by XmlSerializer. The three Read overloads all end in the StreamReader one, and each
' returns Nothing instead of throwing on any failure. AddFile and AddDependency grow their arrays
' by one slot at a time and fill the new last element.
Imports System
Imports System.Xml
Imports System.Xml.Serialization
Imports System.IO

<System.Xml.Serialization.XmlRoot(Namespace:="", IsNullable:=False)> _
Public Class RequiredFiles
    Private _requiredFiles() As RequiredFile
    Private _index As String = "0"

    Public Property Index() As String
        Get
            Return Me._index
        End Get
        Set(ByVal value As String)
            Me._index = value
        End Set
    End Property

    ''' <summary>
    ''' Serialized under the element name f, taken from the property name. A Nothing array means no
    ''' files, and Count then reports 0.
    ''' </summary>
    Public Property f() As RequiredFile()
        Get
            Return _requiredFiles
        End Get
        Set(ByVal Value As RequiredFile())
            _requiredFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Disposing the reader also closes rs, so the caller's stream cannot be used afterwards.
    ''' </summary>
    Public Shared Function Read(ByVal rs As Stream) As RequiredFiles
        Try
            Using sr As New StreamReader(rs)
                Return RequiredFiles.Read(sr)
            End Using
        Catch

        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' A missing or unreadable file gives Nothing.
    ''' </summary>
    Public Shared Function Read(ByVal fname As String) As RequiredFiles
        Try
            Using sr As New StreamReader(fname)
                Return RequiredFiles.Read(sr)
            End Using
        Catch

        End Try
        Return Nothing
    End Function
    Public Shared Function Read(ByVal sr As StreamReader) As RequiredFiles
        Dim ser As XmlSerializer

        Try
            ser = New XmlSerializer(GetType(RequiredFiles))
            Return DirectCast(ser.Deserialize(sr), RequiredFiles)
        Catch
        End Try
        Return Nothing
    End Function
    Public Function Count() As Integer
        If f Is Nothing Then
            Return 0
        Else
            Return f.Length
        End If
    End Function
    ''' <summary>
    ''' ReDim Preserve to upper bound Count() adds one slot, and also works when f is Nothing. With
    ''' 2 files the array becomes length 3 and the new file goes to index 2, which Count() - 1 finds
    ''' again.
    ''' </summary>
    Public Function AddFile(ByVal filename As String) As RequiredFile
        Dim fn() As RequiredFile = f
        ReDim Preserve fn(Count())
        f = fn
        f(Count() - 1) = New RequiredFile(filename)
        Return f(Count() - 1)
    End Function
End Class
Public Class RequiredFile
    Private _Dependencies() As String
    <XmlAttribute()> Private _Name As String
    <XmlAttribute()> Private _Index As Boolean

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create instances while reading.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal Filename As String)
        Name = Filename
    End Sub
    Public Property Dependencies() As String()
        Get
            Dependencies = _Dependencies
        End Get
        Set(ByVal Value As String())
            _Dependencies = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal Value As String)
            Me._Name = Value
        End Set
    End Property
    ''' <summary>
    ''' Written as an XML attribute, like Name, while Dependencies is written as a nested element.
    ''' </summary>
    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Index() As Boolean
        Get
            Return Me._Index
        End Get
        Set(ByVal value As Boolean)
            Me._Index = value
        End Set
    End Property
    Public Function Count() As Integer
        If Dependencies Is Nothing Then
            Return 0
        Else
            Return Dependencies.Length
        End If
    End Function
    ''' <summary>
    ''' Uses the same growth pattern as AddFile: with no dependencies the array becomes length 1 and
    ''' name lands at index 0.
    ''' </summary>
    Public Sub AddDependency(ByVal name As String)
        Dim sa() As String = Dependencies
        ReDim Preserve sa(Count())
        Dependencies = sa
        Dependencies(Count() - 1) = name
    End Sub
End Class
