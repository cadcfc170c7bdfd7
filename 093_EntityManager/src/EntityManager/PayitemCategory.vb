' Builds, fingerprints, saves and loads a tree of pay item categories that mirrors a WinForms tree
' view. EntityManagerDatabase holds one shared root PayitemCategory. Initialize fills it either
' from an XML file path or from a TreeNodeCollection. For the tree, RecurseTreeNodes and
' AddCategory turn each node into a child category, and LoadPayitemCollection turns the node's
' tagged list view items into PayItem entries. SaveSHA and Modified compare hashes of the
' categories and favorites between snapshots, while Write, Read and ReadCategories move the tree
' through XmlSerializer. Favorite and FavoritesEnum hold and walk favorite rows. GEOPayItems holds
' pay item definitions with name/value extras, plus a helper that maps a formula to a compute
' method name.
Imports System.Reflection
Imports System.Windows.Forms
Imports System
Imports System.IO
Imports System.Xml.Serialization
Imports System.Collections
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports System.Xml.Schema
Namespace EntityManager
Public Class EntityManagerDatabase
    ''' <summary>
    ''' One root is shared by every caller. Initialize creates it on first use, and the Root setter
    ''' can swap it out.
    ''' </summary>
    Private Shared _root As PayitemCategory

    Public Shared Sub Initialize(Optional data As Object = Nothing)

        ' An existing root is reused, so a tree rebuild keeps whatever Favorites it already holds.
        If _root Is Nothing Then
            _root = New PayitemCategory
        End If

        If data IsNot Nothing Then
            ' Types are compared by their full names, so only data that is exactly a String or a
            ' TreeNodeCollection does anything. Any other type is ignored without error.
            Select Case data.GetType().ToString()
                Case GetType(String).ToString()
                    ' Both lists on _root are emptied before Read runs. Read stores its result in
                    ' the Root it names rather than in _root.
                    _root.Categories = Nothing
                    _root.Favorites = Nothing
                    _root.Read(CType(data, String))
                Case GetType(TreeNodeCollection).ToString()
                    ' Only the categories are rebuilt here. Favorites are left in place and still
                    ' count toward the hash taken by SaveSHA.
                    _root.Categories = Nothing
                    _root.RecurseTreeNodes(CType(data, TreeNodeCollection), _root)
                    ' A new snapshot is taken right after the rebuild, so Modified then compares
                    ' this tree with the one hashed by the previous SaveSHA.
                    _root.SaveSHA()
            End Select
        End If

    End Sub

    Public Shared Property Root() As PayitemCategory
        Get
            Return _root
        End Get
        Set(value As PayitemCategory)
            _root = value
        End Set
    End Property
End Class


''' <summary>
''' The whole tree serializes under one PayitemDatabase element, with each child category nested as
''' a Category element of the same type, so depth has no fixed limit.
''' </summary>
<Serializable()>
<XmlRoot("PayitemDatabase")>
Public Class PayitemCategory

    Private _favorites As Favorites
    <XmlElement("Favorites")>
    Public Property Favorites() As Favorites
        Get
            Return _favorites
        End Get
        Set(value As Favorites)
            Me._favorites = value
        End Set
    End Property

    Private _title As String

    <XmlAttribute("Title")>
    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(value As String)
            Me._title = value
        End Set
    End Property


    Private _imageIndex As Integer
    <XmlAttribute("Icon")>
    Public Property ImageIndex() As Integer
        Get
            Return _imageIndex
        End Get
        Set(value As Integer)
            Me._imageIndex = value
        End Set
    End Property


    Private _description As String
    <XmlAttribute("Description")>
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(value As String)
            _description = value
        End Set
    End Property


    Private _EMNodes() As PayitemCategory
    <XmlElement("Category")>
    Public Property Categories() As PayitemCategory()
        Get
            Return _EMNodes
        End Get
        Set(value As PayitemCategory())
            _EMNodes = value
        End Set
    End Property


    <Serializable()>
    Public Class PayItem

        Private _imageIndex As Integer
        <XmlAttribute("Icon")>
        Public Property ImageIndex() As Integer
            Get
                Return Me._imageIndex
            End Get
            Set(value As Integer)
                _imageIndex = value
            End Set
        End Property

        Private _entityAttributes As EntityAttributes
        <XmlElement("Attributes")>
        Public Property ea() As EntityAttributes
            Get
                Return _entityAttributes
            End Get
            Set(ByVal Value As EntityAttributes)
                _entityAttributes = Value
            End Set
        End Property

    End Class


    Private _payItems() As PayItem

    <XmlElement("PayItem")>
    Public Property PayItems() As PayItem()
        Get
            Return _payItems
        End Get
        Set(value As PayItem())
            _payItems = value
        End Set
    End Property
    ''' <summary>
    ''' This returns the last index, not the length, and -1 when there are no categories, so adding
    ''' 1 always gives the bound for one more slot.
    ''' </summary>
    Private ReadOnly Property emCount() As Integer
        Get
            Try
                If Not Categories Is Nothing Then
                    Return (Categories.Length - 1)
                End If
            Catch

            End Try
            Return -1
        End Get
    End Property

    Private ReadOnly Property piCount() As Integer
        Get
            Try
                If Not PayItems Is Nothing Then
                    Return (PayItems.Length - 1)
                End If
            Catch

            End Try
            Return -1
        End Get
    End Property

    Public Sub AddPayItem(ByVal item As PayItem)
        ' With 3 items, piCount is 2, ReDim sets bound 3 and length 4, and piCount read again is
        ' 3, the new slot. With no array, the bound is 0 and the item goes to index 0.
        ReDim Preserve PayItems(piCount + 1)
        PayItems(piCount) = item
    End Sub

    Private _SHA1_Original As String
    Private _SHA1_Current As String

    Public Sub New()
    End Sub

    Public Sub SaveSHA()
        _SHA1_Original = _SHA1_Current
        ' The previous current hash becomes the original before the new one is computed, so two
        ' snapshots are always kept. The two hashes are joined with ":".
        _SHA1_Current = GetObjectSHA1(_EMNodes) & ":" & GetObjectSHA1(_favorites)
    End Sub

    Private Sub LoadPayitemCollection(tn As TreeNode)

        ' A node without a Tag yields a category with no pay items.
        If tn.Tag Is Nothing Then Exit Sub
        Try
            Dim itm As PayItem = Nothing
            ' The Tag must be a VB Collection of ListViewItem. If a cast fails, the exception is
            ' logged and the items added before it remain.
            For Each lvi As ListViewItem In CType(tn.Tag, Collection)
                itm = New PayItem
                itm.ImageIndex = lvi.ImageIndex
                ' Each item's Tag object is stored as it is, so this entry and the list view item
                ' share the same attributes object.
                itm.ea = CType(lvi.Tag, EntityAttributes)
                AddPayItem(itm)
            Next
        Catch Aex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & Aex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' After the first SaveSHA, the original is Nothing and the current holds a hash, so this
    ''' returns True. A second SaveSHA on an unchanged tree makes both equal and returns False.
    ''' </summary>
    Public Function Modified() As Boolean
        Return Not _SHA1_Current = _SHA1_Original
    End Function

    Public Function AddCategory(tn As TreeNode) As PayitemCategory

        ' The new child is always placed last, so emCount read afterwards indexes it.
        ReDim Preserve Categories(Me.emCount + 1)
        Categories(emCount) = New PayitemCategory

        Categories(emCount).Title = tn.Text
        Categories(emCount).Description = tn.Name
        Categories(emCount).ImageIndex = tn.ImageIndex
        ' Pay items are loaded into the new child, not into this category.
        Categories(emCount).LoadPayitemCollection(tn)

        Return Categories(emCount)

    End Function

    ''' <summary>
    ''' Depth first, each node becomes a child of em, and that child becomes the parent for the
    ''' node's own subnodes. Only em receives children, not Me.
    ''' </summary>
    Public Sub RecurseTreeNodes(ByVal tNodes As TreeNodeCollection, ByVal em As PayitemCategory)
        Dim categoryNode As PayitemCategory
        For Each tn As TreeNode In tNodes
            categoryNode = em.AddCategory(tn)
            RecurseTreeNodes(tn.Nodes, categoryNode)
        Next
    End Sub

    'only the root payitemcategory has write/read fx

    Public Function Write(ByVal OutputName As String) As Boolean
        Try
            ' Passing False overwrites any existing file instead of appending to it.
            Using writer As System.IO.StreamWriter = New System.IO.StreamWriter(OutputName, False)
                Dim s As XmlSerializer = New XmlSerializer(GetType(PayitemCategory))
                s.Serialize(writer, Me)
                ed_WriteMessage("Pay items database saved to " & OutputName)
            End Using
            ' True is returned only after both serialization and the message complete. Any
            ' exception is logged and the function falls through to False.
            Return True
        Catch Uex As UnauthorizedAccessException
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & Uex.Message)
        Catch Aex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & Aex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return False
    End Function

    Public Sub Read(ByVal InputName As String)
        ' Does not fill this instance. The deserialized object replaces
        ' EntityManagerCore.EntityManagerDatabase.Root (the palette's), whichever instance calls it. On any failure the error is
        ' logged and Root is left as it was.
        Try
            Using reader As FileStream = New FileStream(InputName, System.IO.FileMode.Open, FileAccess.Read)
                Dim dbSerializer As XmlSerializer = New XmlSerializer(GetType(PayitemCategory))
                ' Create an instance of the XmlSerializer class;
                ' specify the type of object to be deserialized.
                EntityManagerCore.EntityManagerDatabase.Root = CType(dbSerializer.Deserialize(reader), PayitemCategory)
            End Using
        Catch fex As FileNotFoundException
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & fex.Message)
        Catch Aex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & Aex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Public Function ReadCategories(ByVal InputName As String) As PayitemCategory()
        Try
            Using reader As FileStream = New FileStream(InputName, System.IO.FileMode.Open, FileAccess.Read)
                Dim dbSerializer As XmlSerializer = New XmlSerializer(GetType(PayitemCategory))
                ' Only the file's category array is returned. Its favorites and top-level
                ' attributes are dropped, and neither Me nor any Root is changed.
                Return CType(dbSerializer.Deserialize(reader), PayitemCategory).Categories

            End Using
        Catch fex As FileNotFoundException
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & fex.Message)
        Catch Aex As Autodesk.AutoCAD.Runtime.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & Aex.Message)
        Catch ex As System.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        ' Nothing is returned both after a failure and for a file without categories, so the
        ' caller cannot tell the two apart.
        Return Nothing
    End Function
End Class 'PayitemCategory
Public Class FavoritesEnum
    Implements IEnumerator
    Public _favorites As Favorite()
    ''' <summary>
    ''' Starts before the first element, as IEnumerator requires, so Current is invalid until
    ''' MoveNext succeeds.
    ''' </summary>
    Dim position As Integer = -1
    Sub New(ByVal list As Favorite())
        _favorites = list
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Try
                ' Reading before the first MoveNext, or past the end, triggers an index error that
                ' is rethrown as InvalidOperationException.
                Return (_favorites(position))
            Catch
                Throw New InvalidOperationException()
            End Try
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' Each call advances the position, even past the end, and keeps returning False there. A
        ' Nothing array throws instead.
        position += 1
        Return (position < _favorites.Length)
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        position = -1
    End Sub

End Class

<Serializable>
Public Class Favorite
    ''' <summary>
    ''' Every field starts as "" or 0, so a new Favorite never has Nothing strings.
    ''' </summary>
    Private _path As String = ""
    Private _description As String = ""
    Private _image As Integer = 0
    Private _layer As String = ""
    Private _block As String = ""

    Public Sub New()
    End Sub
    Public Sub New(ByVal sPath As String)
        Path = sPath
    End Sub
    Public Sub New(ByVal de As DictionaryEntry)
        ' The entry's Value must be a Favorite or the cast throws. The entry's Key is ignored, and
        ' fields are copied one by one into this new object.
        Dim data As Favorite = CType(de.Value, Favorite)
        Path = data.Path
        Description = data.Description
        Image = data.Image
        Layer = data.Layer
        Block = data.Block
    End Sub

    Public Property Path() As String
        Get
            Return _path
        End Get
        Set(ByVal value As String)
            _path = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property

    Public Property Image() As Integer
        Get
            Return _image
        End Get
        Set(ByVal value As Integer)
            _image = value
        End Set
    End Property

    Public Property Layer() As String
        Get
            Return _layer
        End Get
        Set
            _layer = value
        End Set
    End Property
    Public Property Block() As String
        Get
            Return _block
        End Get
        Set(value As String)
            _block = value
        End Set
    End Property

    <XmlIgnoreAttribute()>
    Public Property Row() As String()
        Get
            ' The order is fixed as Path, Description, Image, Layer, Block, and the setter reads
            ' values back by the same positions.
            Return New String() {Path, Description, Image.ToString, Layer, Block}
        End Get
        Set(value As String())
            ' At least five elements are required. A non-numeric third element makes CInt throw.
            Path = CStr(value(0))
            Description = CStr(value(1))
            Image = CInt(value(2))
            Layer = CStr(value(3))
            Block = CStr(value(4))
        End Set
    End Property


    <XmlIgnore()>
    Public ReadOnly Property Key() As String
        Get
            ' Parts are joined without a separator and Image is left out, so Path "ab" with
            ' Description "c" and Path "a" with Description "bc" give the same key, "abc".
            Return Path & Description & Layer & Block
        End Get
    End Property

End Class


Public Class GEOPayItems

    Private _PayItems() As PayItem
    <XmlElement(IsNullable:=False)>
    Public Property Items() As PayItem()
        Get
            Return _PayItems
        End Get
        Set(value As PayItem())
            _PayItems = value
        End Set
    End Property
    Private Function Count() As Integer
        If Items Is Nothing Then Return 0
        Return Items.Count
    End Function
    Public Sub Add(ByVal value As PayItem)
        ' Same growth as elsewhere: the bound is set to the old count, then the value goes into
        ' the last slot, index Count minus 1.
        ReDim Preserve Items(Count)
        Items(Count - 1) = value
    End Sub
    Public Class PayItem
        Private _Name As String
        Private _Description As String
        Private _ComputeMethod As String
        Private _Rounding As String
        Private _RoundUp As Boolean
        Private _QuantityFactor As String

        Public Sub New()
            _Name = ""
            _RoundUp = False
            _Description = ""
            _ComputeMethod = ""
            ' Rounding and quantity factor are kept as text, not numbers.
            _Rounding = "0.10000"
            _QuantityFactor = "1.00000"
        End Sub
        <XmlAttribute("Name")>
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                ' Names are normalized on every assignment, including during XML loading, while
                ' the constructor sets "" directly without normalizing.
                _Name = PayitemNormalize.NormalizePayItem.Normalize(value)
            End Set
        End Property
        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property
        Public Property ComputeMethod() As String
            Get
                Return _ComputeMethod
            End Get
            Set(ByVal value As String)
                _ComputeMethod = value
            End Set
        End Property
        Public Property QuantityFactor() As String
            Get
                Return _QuantityFactor
            End Get
            Set(ByVal value As String)
                _QuantityFactor = value
            End Set
        End Property
        ''' <summary>
        ''' Rounding and RoundUp are not written to XML, so an item loaded from a file returns to
        ''' the constructor defaults of "0.10000" and False.
        ''' </summary>
        <XmlIgnore()>
        Public Property Rounding() As String
            Get
                Return _Rounding
            End Get
            Set(ByVal value As String)
                _Rounding = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property RoundUp() As Boolean
            Get
                Return _RoundUp
            End Get
            Set(ByVal value As Boolean)
                _RoundUp = value
            End Set
        End Property


        ''' <summary>
        ''' A name/value pair written as an Adhoc element with two attributes. The parameterless
        ''' constructor is what XmlSerializer uses to create it.
        ''' </summary>
        Public Class AdhocClass
            Private _name As String
            Private _value As String

            Public Sub New(ByVal name As String, ByVal value As String)
                Me.Name = name
                Me.Value = value
            End Sub
            Public Sub New()
                _value = ""
                _name = ""
            End Sub

            <XmlAttribute("Name")>
            Public Property Name() As String
                Get
                    Return _name
                End Get
                Set(ByVal value As String)
                    _name = value
                End Set
            End Property

            <XmlAttribute("Value")>
            Public Property Value() As String
                Get
                    Return _value
                End Get
                Set(ByVal value As String)
                    _value = value
                End Set
            End Property

        End Class 'AdhocClass

        Private _Adhocs() As AdhocClass
        <XmlElement("Adhoc", IsNullable:=False)>
        Public Property Adhocs() As AdhocClass()
            Get
                Return Me._Adhocs
            End Get
            Set(ByVal value As AdhocClass())
                Me._Adhocs = value
            End Set
        End Property

        Public ReadOnly Property Key() As String
            Get
                ' Spaces are removed and the name is upper-cased, so "ab c" and "ABC" share a key.
                Return Name.Replace(" ", "").ToUpper
            End Get
        End Property

        Private Function Count() As Integer
            If Adhocs Is Nothing Then Return 0
            Return Adhocs.Count
        End Function
        Public Sub AddAdhoc(ByVal value As AdhocClass)
            ' Grows the array by one in the same way as Add, with a missing array counted as
            ' empty.
            ReDim Preserve Adhocs(Count)
            Adhocs(Count - 1) = value
        End Sub
    End Class


    Public Shared Function TranslateComputeMethod(inFormula As String) As String
        Dim separator() As Char = ":=".ToCharArray
        Dim methodName As String = ""
        Try
            'if one delimited string SL (Special Length)
            If inFormula.Length = 2 Then
                Return udefs.getComputeMethod(inFormula)
            End If

            ' Text before the first ":" or "=" is the method name, so "LF_INCR:5" yields
            ' "LF_INCR".
            methodName = inFormula.Split(separator)(0).Trim()
            Select Case methodName.ToUpper
                ' "LF_INCR" is looked up as "LF". Case is ignored for the match, but TN and other
                ' names are passed on with their original case.
                Case "LF_INCR" : Return udefs.getComputeMethod("LF")
                ' For TN, the lookup result is returned even when it is empty, unlike the other
                ' names.
                Case "TN" : Return udefs.getComputeMethod(methodName)
                Case Else
                    Dim tmp = udefs.getComputeMethod(methodName)
                    ' An empty lookup result (Nothing also compares equal to "") falls through to
                    ' returning the input.
                    If tmp <> "" Then Return tmp
            End Select

        Catch ex As System.Exception
            Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try


        ' An unmatched formula comes back trimmed, with its ":" or "=" part kept. A Nothing input
        ' throws on Length, is logged, and Trim turns it into "".
        Return Trim(inFormula)
    End Function
End Class
End Namespace
