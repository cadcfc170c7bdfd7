' Holds a tree of pay item categories that XmlSerializer saves to and loads from an XML file whose
' root element is PayitemDatabase. RecurseTreeNodes walks a TreeView's nodes depth first and calls
' AddCategory for each one. AddCategory copies the node's text, name and icon into a new child
' category and fills its pay items from the ListViewItems kept in the node's Tag. SaveSHA and
' Modified detect changes by comparing hashes taken at successive calls, and Write, Read and
' ReadCategories persist the tree. The class also serves as a trimmed, case-insensitive comparer
' of nested PayItem objects, which the shared SearchForPayItem methods use to look a name up in
' PayItemListEMX and return that item's NodeOriginal.
Imports System.Linq
Imports System.Xml.Serialization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

<Serializable()> _
<System.Xml.Serialization.XmlRootAttribute("PayitemDatabase")> _
Public Class PayitemCategory
    Implements IEqualityComparer(Of PayitemCategory.PayItem)

#Region "Variables"
    Private _favorites As Favorites
    Private _title As String
    Private _imageIndex As Integer
    Private _description As String
    Private _EMNodes As PayitemCategory()
    Private _payItems As PayItem()
    ''' <summary>
    ''' _SHA1_Current is the hash from the latest SaveSHA call and _SHA1_Original is the one from
    ''' the call before it; Modified compares the two.
    ''' </summary>
    Private _SHA1_Original, _SHA1_Current As String
    ''' <summary>
    ''' Holds the name the shared FindPayItem predicate compares against; SearchForPayItem sets it
    ''' just before calling Find, because a predicate passed by AddressOf receives only the item.
    ''' </summary>
    Private Shared FindPayItemName As String = ""
    Private _filename As String
#End Region

#Region "Serialization Setters & formatters"
    ''' <summary>
    ''' Marked XmlIgnore, so the path is not written into the file; Read sets it after loading, and
    ''' Write uses it when no output name is given.
    ''' </summary>
    <XmlIgnore()> _
    Public Property Filename() As String
        Get
            Return _filename
        End Get
        Set(ByVal Value As String)
            _filename = Value
        End Set
    End Property

    <XmlElement("Favorites")> _
    Public Property Favorites() As Favorites
        Get
            Return _favorites
        End Get
        Set(ByVal Value As Favorites)
            _favorites = Value
        End Set
    End Property


    <XmlAttribute("Title")> _
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal Value As String)
            _title = Value
        End Set
    End Property


    <XmlAttribute("Icon")> _
    Public Property ImageIndex() As Integer
        Get
            Return _imageIndex
        End Get
        Set(ByVal Value As Integer)
            _imageIndex = Value
        End Set
    End Property

    <XmlAttribute("Description")> _
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal Value As String)
            _description = Value
        End Set
    End Property


    ''' <summary>
    ''' Child categories are written as repeated Category elements, so the tree nests to any depth
    ''' in the XML.
    ''' </summary>
    <XmlElement("Category")> _
    Public Property Categories() As PayitemCategory()
        Get
            Return _EMNodes
        End Get
        Set(ByVal Value As PayitemCategory())
            _EMNodes = Value
        End Set
    End Property


    <XmlElement("PayItem")> _
    Public Property PayItems() As PayItem()
        Get
            Return _payItems
        End Get
        Set(ByVal Value As PayItem())
            _payItems = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the last valid index, not the length: 3 categories give 2, and a Nothing array gives
    ''' -1, so AddCategory can grow the array with emCount + 1 in both cases.
    ''' </summary>
    Private ReadOnly Property emCount() As Integer
        Get
            Try
                If Categories IsNot Nothing Then Return Categories.Length - 1
            Catch
            End Try

            Return -1
        End Get
    End Property

    Private ReadOnly Property piCount() As Integer
        Get
            Try
                If PayItems IsNot Nothing Then Return PayItems.Length - 1
            Catch
            End Try

            Return -1
        End Get
    End Property
#End Region

#Region "Sub-Routines & Functions"

    ''' <summary>
    ''' Grows the array by one and stores the item at the new last index. With 3 items piCount is 2,
    ''' so ReDim to upper bound 3 gives length 4, and piCount then reads 3. On a Nothing array
    ''' piCount is -1, so ReDim(0) creates a one-element array.
    ''' </summary>
    Public Sub AddPayItem(ByVal item As PayItem)
        ReDim Preserve Me.PayItems(Me.piCount + 1)
        Me.PayItems(Me.piCount) = item
    End Sub

    ''' <summary>
    ''' Moves the previous current hash into the original slot before hashing the categories and
    ''' favorites again. After the first call the original is Nothing, so Modified returns True; a
    ''' second call with no change in between makes both equal, and Modified returns False.
    ''' </summary>
    Public Sub SaveSHA()
        _SHA1_Original = _SHA1_Current
        _SHA1_Current = GetObjectSHA1(_EMNodes) & ":" & GetObjectSHA1(_favorites)
    End Sub

    ''' <summary>
    ''' Expects the node's Tag to be a Collection of ListViewItems whose own Tag is
    ''' EntityAttributes. A cast failure is swallowed and keeps the pay items added before it; a
    ''' node with no Tag adds none.
    ''' </summary>
    Private Sub LoadPayitemCollection(ByVal tn As TreeNode)
        If tn.Tag IsNot Nothing Then
            Try
                Dim pi As PayItem = Nothing
                For Each li As ListViewItem In CType(tn.Tag, Collection)
                    pi = New PayItem()
                    pi.ImageIndex = li.ImageIndex
                    pi.ea = CType(li.Tag, EntityAttributes)
                    AddPayItem(pi)
                Next

            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Function Modified() As Boolean
        Return _SHA1_Current <> _SHA1_Original
    End Function

    ''' <summary>
    ''' Appends a child category built from the node (Text to Title, Name to Description, plus the
    ''' icon index) and returns it, so RecurseTreeNodes can hang the node's children under that
    ''' child.
    ''' </summary>
    Public Function AddCategory(ByVal tn As TreeNode) As PayitemCategory
        ReDim Preserve Categories(Me.emCount + 1)
        Categories(Me.emCount) = New PayitemCategory()
        Categories(Me.emCount).Title = tn.Text
        Categories(Me.emCount).Description = tn.Name()
        Categories(Me.emCount).ImageIndex = tn.ImageIndex
        Categories(Me.emCount).LoadPayitemCollection(tn)
        Return Categories(Me.emCount)
    End Function

    ''' <summary>
    ''' Works depth first: each node becomes a child of em, and its own subnodes are added under
    ''' that new child. Me is not touched; the caller passes the root as em.
    ''' </summary>
    Public Sub RecurseTreeNodes(ByVal tNodes As TreeNodeCollection, ByVal em As PayitemCategory)
        For Each tn As TreeNode In tNodes
            RecurseTreeNodes(tn.Nodes, em.AddCategory(tn))
        Next
    End Sub

    ''' <summary>
    ''' Overwrites the target file with the whole object serialized and returns True on success.
    ''' Otherwise it shows a message box with the exception text and returns False.
    ''' </summary>
    Public Function Write(Optional ByVal OutputName As String = "") As Boolean
        Dim Msg As String = "Unknown"

        Try
            If OutputName = "" Then
                OutputName = Filename
            End If

            Using Stream As New StreamWriter(OutputName, False)
                Dim Ser As New XmlSerializer(GetType(PayitemCategory))
                Ser.Serialize(Stream, Me)
            End Using

            Return True

        Catch ex As UnauthorizedAccessException
            Msg = "Exception in: " & MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message
        Catch ex As Exception
            Msg = "Exception in: " & MethodInfo.GetCurrentMethod().Name & " Reason: " & ex.Message
        End Try

        MsgBox("Failed to serialize data. " & Msg)
        Return False
    End Function
    ''' <summary>
    ''' Returns a new instance loaded from the file and leaves Me unchanged. The path is stored on
    ''' the result because Filename is not serialized. Any failure, such as a missing file or bad
    ''' XML, yields Nothing.
    ''' </summary>
    Public Function Read(ByVal InputName As String) As PayitemCategory

        Try

            Using stream As New FileStream(InputName, FileMode.Open, FileAccess.Read)
                Dim deserializer As New XmlSerializer(GetType(PayitemCategory))
                Dim pc As PayitemCategory = CType(deserializer.Deserialize(stream), PayitemCategory)
                pc.Filename = InputName
                Return pc
            End Using

        Catch ex As FileNotFoundException


        Catch ex As Exception


        End Try


        Return Nothing

    End Function

    ''' <summary>
    ''' Loads the whole file but returns only the root's child categories; the result is Nothing on
    ''' any failure or when the root has none.
    ''' </summary>
    Public Function ReadCategories(ByVal InputName As String) As PayitemCategory()

        Try

            Using stream As New FileStream(InputName, FileMode.Open, FileAccess.Read)
                Dim deserializer As New XmlSerializer(GetType(PayitemCategory))
                Return (CType(deserializer.Deserialize(stream), PayitemCategory).Categories)

            End Using

        Catch ex As FileNotFoundException


        Catch ex As Exception


        End Try


        Return Nothing

    End Function

    ''' <summary>
    ''' Pay items match when their ea.PayItem strings are equal after trimming and upper-casing, so
    ''' " abc " equals "ABC".
    ''' </summary>
    Public Overloads Function Equals(ByVal x As PayItem, ByVal y As PayItem) As Boolean Implements IEqualityComparer(Of PayItem).Equals
        Return Trim(x.ea.PayItem).ToUpper = Trim(y.ea.PayItem).ToUpper
    End Function

    ''' <summary>
    ''' Every item gets the same hash, so any hash-based lookup using this comparer decides by
    ''' Equals alone.
    ''' </summary>
    Public Overloads Function GetHashCode(ByVal obj As PayItem) As Integer Implements IEqualityComparer(Of PayItem).GetHashCode
        Return (-1)
    End Function

    ''' <summary>
    ''' x exists only to serve as the comparer for Contains. Contains and Find use the same trimmed,
    ''' case-insensitive match, so once Contains is True, Find returns the first matching item and
    ''' its NodeOriginal is returned; otherwise the result is Nothing.
    ''' </summary>
    Public Shared Function SearchForPayItem(ByVal pi As PayItem) As TreeNode
        Dim x As New PayitemCategory
        FindPayItemName = pi.ea.PayItem

        If PayItemListEMX.Contains(pi, x) Then
            Return PayItemListEMX.Find(AddressOf FindPayItem).ea.NodeOriginal
        End If

        Return Nothing


    End Function

    ''' <summary>
    ''' Wraps the text in a temporary PayItem so the same search applies; the parameterless
    ''' constructor creates ea, so setting its PayItem here does not hit Nothing.
    ''' </summary>
    Public Shared Function SearchForPayItem(ByVal text As String) As TreeNode
        If PayItemListEMX Is Nothing Then Return Nothing


        Dim pi As New PayItem
        pi.ea.PayItem = text
        Return SearchForPayItem(pi)

    End Function

    Private Shared Function FindPayItem(ByVal pi As PayItem) As Boolean
        Return Trim(pi.ea.PayItem).ToUpper = Trim(FindPayItemName).ToUpper
    End Function


#End Region

#Region "Moved Here"

    ''' <summary>
    ''' Both constructors create an EntityAttributes, so ea starts out set.
    ''' </summary>
    <Serializable()> _
    Public Class PayItem

#Region "Variables"
        Private _imageIndex As Integer
        Private _entityAttributes As EntityAttributes
        Private _index As String

#End Region
        Sub New()
            _entityAttributes = New EntityAttributes(True)
        End Sub
        Sub New(name As String)
            _entityAttributes = New EntityAttributes(True)
            Me.ea.PayItem = name
        End Sub

        ''' <summary>
        ''' Marked XmlIgnore, so Index is neither saved nor carried through Clone.
        ''' </summary>
        <XmlIgnore()> _
        Public Property Index() As String
            Get
                Return _index
            End Get
            Set(ByVal Value As String)
                _index = Value
            End Set
        End Property
        <XmlAttribute("Icon")> _
        Public Property ImageIndex() As Integer
            Get
                Return _imageIndex
            End Get
            Set(ByVal Value As Integer)
                _imageIndex = Value
            End Set
        End Property

        <XmlElement("Attributes")> _
        Public Property ea() As EntityAttributes
            Get
                Return _entityAttributes
            End Get
            Set(ByVal Value As EntityAttributes)
                _entityAttributes = Value
            End Set
        End Property

        ''' <summary>
        ''' Makes a deep copy by serializing to memory and reading it back; the stream is rewound
        ''' first because Deserialize reads from the current position. Index comes back Nothing, and
        ''' any failure returns Nothing.
        ''' </summary>
        Public Function Clone() As PayItem

            Try
                Using stream As New MemoryStream()
                    Dim deserializer As New XmlSerializer(GetType(PayItem))

                    deserializer.Serialize(stream, Me)
                    stream.Seek(0, SeekOrigin.Begin)

                    Return DirectCast(deserializer.Deserialize(stream), PayItem)
                End Using

            Catch ex As Exception

            End Try

            Return Nothing
        End Function


    End Class

#End Region

End Class
