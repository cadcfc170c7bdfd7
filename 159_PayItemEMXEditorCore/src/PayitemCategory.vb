' Mirrors a tree of nodes into a serializable hierarchy of pay item categories, saves and loads
' that hierarchy as XML, and loads unit definitions from a CSV source. RecurseTreeNodes walks the
' tree depth first, and AddCategory turns each node into a child category whose pay items come
' from the ListViewItems held in the node's Tag. SaveSHA and Modified track changes by comparing
' two successive hash snapshots. UnitDefinitions parses quoted CSV lines and gathers every
' distinct colon-separated parameter into one list shared by all instances.
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.TextBox
Imports System.Xml.Serialization
Imports PayitemNormalizeCore
Imports PayitemNormalizeCore.EntityAttributes

''' <summary>
''' XmlRoot sets the root element name that Write produces and that Read and ReadCategories expect.
''' </summary>
<Serializable()>
<XmlRoot("PayitemDatabase")>
Public Class PayitemCategory : Implements IEqualityComparer(Of PayItem)

    ''' <summary>
    ''' A pay item's data lives in its EntityAttributes, which are serialized as the "Attributes"
    ''' element.
    ''' </summary>
    <Serializable()>
    Public Class PayItem
        ''' <summary>
        ''' Both constructors create the attributes object, so ea is not Nothing on a freshly built
        ''' item; XmlSerializer also uses this constructor and then replaces ea when the element is
        ''' present.
        ''' </summary>
        Public Sub New()
            _entityAttributes = New EntityAttributes(True)
        End Sub
        Public Sub New(name As String)
            _entityAttributes = New EntityAttributes(True)
            ea.PayItem = name
        End Sub
        ''' <summary>
        ''' Index is not serialized, so XML round trips, Clone included, leave it unset.
        ''' </summary>
        <XmlIgnore()> Public Property Index As String
        ''' <summary>
        ''' Makes a deep copy by serializing to memory and deserializing; any failure returns
        ''' Nothing instead of throwing.
        ''' </summary>
        Public Function Clone() As PayItem
            Try
                Using ms As New IO.MemoryStream
                    Dim P1 As New XmlSerializer(GetType(PayItem))
                    P1.Serialize(ms, Me)
                    ' The stream must be rewound, or Deserialize would start reading at the end of
                    ' the written data.
                    ms.Seek(0, IO.SeekOrigin.Begin)
                    Dim p2 As PayItem = P1.Deserialize(ms)
                    Return p2
                End Using
            Catch ex As Exception
            End Try
            Return Nothing
        End Function
        <XmlAttribute("Icon")> Public Property ImageIndex As Integer
        <XmlElement("Attributes")> Public Property ea As EntityAttributes
            Get
                Return _entityAttributes
            End Get
            Set(value As EntityAttributes)
                _entityAttributes = value
            End Set
        End Property
        Private _entityAttributes As EntityAttributes
    End Class
    Private _favorites As Favorites

    ''' <summary>
    ''' Filename is not stored in the XML; Read sets it from the path it loaded, and Write falls
    ''' back to it.
    ''' </summary>
    <XmlIgnore()> Public Property Filename As String
        Get
            Return _filename
        End Get
        Set(value As String)
            _filename = value
        End Set
    End Property

    <XmlElement("Favorites")> Public Property Favorites As Favorites
        Get
            Return _favorites
        End Get
        Set(value As Favorites)
            _favorites = value
        End Set
    End Property
    <XmlAttribute("Title")> Public Property Title As String
    <XmlAttribute("Icon")> Public Property ImageIndex As Integer
    <XmlAttribute("Description")> Public Property Description As String

    Private _EMNodes As PayitemCategory()
    <XmlElement("Category")> Public Property Categories As PayitemCategory()
        Get
            Return _EMNodes
        End Get
        Set(value As PayitemCategory())
            _EMNodes = value
        End Set
    End Property

    Private _payItems As PayitemCategory.PayItem()
    <XmlElement("PayItem")> Public Property PayItems As PayItem()
        Get
            Return _payItems
        End Get
        Set(value As PayItem())
            _payItems = value
        End Set
    End Property

    ''' <summary>
    ''' Gives the last valid index of Categories, or -1 when there is none, so adding 1 always
    ''' yields the new array's upper bound.
    ''' </summary>
    Private ReadOnly Property emCount As Integer
        Get
            Try
                If Categories IsNot Nothing Then Return (Categories.Length - 1)
            Catch
            End Try
            Return -1
        End Get
    End Property

    Private ReadOnly Property piCount As Integer
        Get
            Try
                If PayItems IsNot Nothing Then Return (PayItems.Length - 1)
            Catch
            End Try
            Return -1
        End Get
    End Property

    Public Sub AddPayItem(item As PayItem)
        ' Grows the array by one. With 2 items piCount is 1, ReDim makes bound 2, piCount then
        ' reads 2, and the item lands in the new last slot; with no array it becomes a single slot
        ' at 0.
        ReDim Preserve PayItems(piCount + 1)
        PayItems(piCount) = item
    End Sub

    ''' <summary>
    ''' Shifts the previous snapshot into the original and hashes the categories and favorites. Only
    ''' these two are hashed, so the root's own pay items and attributes don't affect Modified.
    ''' After the first call the original is Nothing and Modified is True; a second call with no
    ''' changes makes both snapshots match.
    ''' </summary>
    Public Sub SaveSHA()
        _SHA1_Original = _SHA1_Current
        _SHA1_Current = GetObjectSHA1(_EMNodes) & ":" & GetObjectSHA1(_favorites)
    End Sub

    ''' <summary>
    ''' Expects the node's Tag to be a Collection of ListViewItems whose Tag holds EntityAttributes.
    ''' An exception stops the loop silently, and items already added stay.
    ''' </summary>
    Private Sub LoadPayitemCollection(tn As TreeNode)
        If tn.Tag IsNot Nothing Then
            Try
                Dim newItem As PayItem = Nothing
                For Each li As ListViewItem In CType(tn.Tag, Collection)

                    newItem = New PayItem With {.ImageIndex = li.ImageIndex, .ea = li.Tag}
                    AddPayItem(newItem)
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private _SHA1_Original As String
    Private _SHA1_Current As String
    Public Function Modified() As Boolean
        Return _SHA1_Current <> _SHA1_Original
    End Function
    ''' <summary>
    ''' Adds a child category: the node's Text becomes the Title and its Name becomes the
    ''' Description. The child is returned so the caller can attach grandchildren to it.
    ''' </summary>
    Public Function AddCategory(tn As TreeNode) As PayitemCategory
        ReDim Preserve Categories(emCount + 1)
        Categories(emCount) = New PayitemCategory
        Categories(emCount).Title = tn.Text
        Categories(emCount).Description = tn.Name
        Categories(emCount).ImageIndex = tn.ImageIndex
        Categories(emCount).LoadPayitemCollection(tn)
        Return Categories(emCount)
    End Function

    ''' <summary>
    ''' Works through em rather than Me, so one call on any instance mirrors the whole node
    ''' collection under the given category, depth first.
    ''' </summary>
    Public Sub RecurseTreeNodes(tNodes As TreeNodeCollection, em As PayitemCategory)
        For Each tn As TreeNode In tNodes
            RecurseTreeNodes(tn.Nodes, em.AddCategory(tn))
        Next


    End Sub

    Dim _filename As String
    ''' <summary>
    ''' An empty name writes to Filename. The file is overwritten, not appended to, and any failure
    ''' shows a message box and returns False.
    ''' </summary>
    Public Function Write(Optional OutputName As String = "") As Boolean
        Dim ExceptionError As String = "Unknown"
        Try
            If OutputName = "" Then OutputName = Me.Filename
            Using sw As New IO.StreamWriter(OutputName, False)
                Dim S As New XmlSerializer(GetType(PayitemCategory))
                S.Serialize(sw, Me)
            End Using

            Return True
        Catch uaeAccessError As UnauthorizedAccessException
            ExceptionError = "Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & uaeAccessError.Message
            GoTo reportError

        Catch ex As Exception
            ExceptionError = "Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message
            GoTo reportError
        End Try

reportError:
        MsgBox("Failed to serialize data. " & ExceptionError)
        Return False
    End Function

    ''' <summary>
    ''' Returns a new instance rather than filling this one; any failure, a missing file included,
    ''' returns Nothing.
    ''' </summary>
    Public Function Read(InputName As String) As PayitemCategory
        Try
            Using fs As New IO.FileStream(InputName, IO.FileMode.Open, IO.FileAccess.Read)
                Dim P1 As New XmlSerializer(GetType(PayitemCategory))
                Dim PayCat As PayitemCategory = P1.Deserialize(fs)
                PayCat.Filename = InputName
                Return PayCat
            End Using
        Catch cae As IO.FileNotFoundException
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns only the top-level categories of the file, or Nothing on failure.
    ''' </summary>
    Public Function ReadCategories(InputName As String) As PayitemCategory()
        Try
            Using fs As New IO.FileStream(InputName, IO.FileMode.Open, IO.FileAccess.Read)

                Dim P1 As New XmlSerializer(GetType(PayitemCategory))
                Dim payItemcat As PayitemCategory = P1.Deserialize(fs)
                Return payItemcat.Categories

            End Using
        Catch cae As IO.FileNotFoundException
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Overloads Function Equals(x As PayItem, y As PayItem) As Boolean Implements IEqualityComparer(Of PayItem).Equals
        Return Trim(x.ea.PayItem).ToUpper = Trim(y.ea.PayItem).ToUpper
    End Function

    ''' <summary>
    ''' A constant hash puts every item in one bucket, so hashing collections fall back to Equals
    ''' for every comparison.
    ''' </summary>
    Public Overloads Function GetHashCode(obj As PayItem) As Integer Implements IEqualityComparer(Of PayItem).GetHashCode
        Return -1
    End Function

    ''' <summary>
    ''' Shared state that FindPayItem reads. SearchForPayItem must set it before calling Find,
    ''' because the predicate takes only the item.
    ''' </summary>
    Shared FindPayItemName As String = ""
    ''' <summary>
    ''' Checks existence with the name comparer, then finds the matching entry and returns the tree
    ''' node stored in its attributes.
    ''' </summary>
    Public Shared Function SearchForPayItem(pi As PayItem) As TreeNode
        Dim comparer As New PayitemCategory()
        FindPayItemName = pi.ea.PayItem
        If PayItemListEMX.Contains(pi, comparer) Then
            Dim s = PayItemListEMX.Find(AddressOf FindPayItem)
            Return s.ea.NodeOriginal
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Wraps the text in a temporary pay item so it can go through the same comparer-based search.
    ''' </summary>
    Public Shared Function SearchForPayItem(text As String) As TreeNode
        If PayItemListEMX Is Nothing Then Return Nothing
        Dim item As New PayItem
        item.ea.PayItem = text
        Return SearchForPayItem(item)
    End Function

    Private Shared Function FindPayItem(pi As PayItem) As Boolean
        Return Trim(pi.ea.PayItem).ToUpper = Trim(FindPayItemName).ToUpper
    End Function

End Class
Public Class UnitDefinitions

    Public Class UnitDefinition

        Public Property UnitName As String

        Public Property UnitLabel As String
        ''' <summary>
        ''' Every assigned value is also split into the shared parameter list.
        ''' </summary>
        Public Property UnitParameters As String
            Get
                Return _UnitParameters
            End Get
            Set(value As String)
                AddToParms(value)
                _UnitParameters = value
            End Set
        End Property
        Public Property UnitDescription As String

        Public Property EvaluationExpression As String

        Public Property UnitMeasurement As String

        Private _UnitParameters As String
        Public Property UnitType As String
            Get
                Return _unitType
            End Get
            Set(value As String)
                _unitType = value
            End Set
        End Property

        Private _unitType As String

    End Class
    ''' <summary>
    ''' Loads the embedded CSV resource at once, since an empty filename selects it.
    ''' </summary>
    Public Sub New()
        Read("")
    End Sub
    Public Function Count() As Integer
        If UnitsDefinitions Is Nothing Then Return 0
        Return UnitsDefinitions.Count
    End Function
    Public Sub Add(value As UnitDefinition)
        ' Count() is still the old length here, so the new upper bound equals it; after the resize
        ' Count() is one higher, and the value goes into the last slot.
        ReDim Preserve UnitsDefinitions(Count())
        UnitsDefinitions(Count() - 1) = value
    End Sub
    ''' <summary>
    ''' Compares trimmed names without case; the other lookups drop case but do not trim.
    ''' </summary>
    Public Function isUnit(value As String) As Boolean
        Try
            For Each u In UnitsDefinitions()
                If Trim(value).ToUpper = Trim(u.UnitName).ToUpper Then Return True
            Next
        Catch ex As Exception

        End Try
        Return False
    End Function
    Public Function getUnitDefinition(value As String) As UnitDefinition
        Try
            For Each u In UnitsDefinitions()
                ' A null value, or a Nothing array, raises an exception that is caught, so the
                ' method returns Nothing.
                If value.ToUpper = u.UnitName.ToUpper Then Return u
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    Public Function getComputeMethod(value As String) As String
        Try
            For Each u In UnitsDefinitions()
                ' Builds "NAME=expression" with the unit name upper-cased; for a name "ea" with
                ' expression "x" it gives "EA=x".
                If value.ToUpper = u.UnitName.ToUpper Then Return u.UnitName.ToUpper & "=" & u.EvaluationExpression
            Next
        Catch ex As Exception

        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Leaves p unchanged when no unit matches.
    ''' </summary>
    Public Sub getComputeMethodandDescription(ByRef p As AECPayItems.PayItem, value As String)
        Try
            For Each u In UnitsDefinitions()
                If value.ToUpper = u.UnitName.ToUpper Then
                    p.ComputeMethod = u.UnitName.ToUpper & "=" & u.EvaluationExpression
                    p.ComputeMethodDescription = u.UnitDescription
                    Return
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
    Public Function getDescriptionByUnitName(value As String) As String
        Try
            For Each u In UnitsDefinitions()
                If value.ToUpper = u.UnitName.ToUpper Then Return u.UnitDescription
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function
    Public Property UnitsDefinitions() As UnitDefinition()
        Get
            Return _UnitsDefinitions
        End Get
        Set(value As UnitDefinition())
            _UnitsDefinitions = value
        End Set
    End Property
    ''' <summary>
    ''' Splits on colons and drops empty parts; "a::b:a" adds "a" and "b" at most once each. The
    ''' list is shared, so it keeps growing across every Read and every instance.
    ''' </summary>
    Private Shared Sub AddToParms(value As Object)
        Dim parts() As String = value.Split({":"}, StringSplitOptions.RemoveEmptyEntries)
        For Each p In parts
            If Not _ParmsList.Contains(p) Then
                _ParmsList.Add(p)
            End If
        Next
    End Sub
    Private Shared _ParmsList As New List(Of String)

    Public ReadOnly Property Parameters As List(Of String)
        Get
            Return _ParmsList
        End Get
    End Property

    Private _UnitsDefinitions As UnitDefinition()

    Public Sub Read(filename As String)
        Try
            Dim Parms() As String
            Dim line As String
            Dim ud As UnitDefinition
            Dim isr As IO.StreamReader
            ' A blank or missing file path falls back to the CSV resource embedded in the
            ' assembly.
            If Trim(filename) <> "" AndAlso New IO.FileInfo(filename).Exists Then
                isr = New IO.StreamReader(filename)
            Else
                isr = New IO.StreamReader(Reflection.Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("PayItemEMXEditorCore.UnitDefinitions.csv"))
            End If
            ' Clears earlier definitions so Add rebuilds the array from scratch.
            UnitsDefinitions = Nothing

            Try
                ' The body runs before the Peek check, so at least one definition is added even
                ' from an empty stream.
                Do
                    line = isr.ReadLine()
                    Parms = mySplit(line)
                    ud = New UnitDefinition

                    ' Fields are taken by position; a short line leaves the later fields unset,
                    ' and the definition is still added.
                    Try
                        ud.UnitName = Parms(0)
                        ud.UnitLabel = Parms(1)
                        ud.UnitParameters = Parms(2)
                        ud.UnitDescription = Parms(3)
                        ud.EvaluationExpression = Parms(4)
                        ud.UnitMeasurement = Parms(5)
                        ud.UnitType = Parms(6)

                    Catch
                    End Try

                    Me.Add(ud)
                Loop Until isr.Peek = -1
            Catch ex As Exception
            End Try
            isr.Close()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Commas inside double quotes are swapped for a null character before splitting, then
    ''' restored, and the quotes are dropped. For example, a,"b,c",d gives a | b,c | d.
    ''' </summary>
    Private Function mySplit(value As String) As String()
        Try
            Dim qoute As Boolean = False
            Dim s = ""
            For Each c In value
                If c = """"c Then
                    qoute = Not qoute
                Else
                    If qoute Then
                        If c = "," Then c = ControlChars.NullChar
                    End If
                End If
                s &= c

            Next


            ' Only commas outside quotes remain, so this split gives the fields.
            Dim oldvalue() As String = Split(s, ",")

            For i As Integer = 0 To oldvalue.Count - 1
                oldvalue(i) = oldvalue(i).Replace(ControlChars.NullChar, ","c).Replace("""", "")
            Next
            Return oldvalue
        Catch
        End Try
        Return Nothing
    End Function
End Class
