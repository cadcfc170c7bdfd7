' Maps an XML pay item database onto nested categories, each holding pay items with their
' attributes, and keeps two shared flat indexes of the items read. Read deserializes a file, then
' walks the category tree depth first, appending each nested item's Id and object to the shared
' lists; on any failure it trims those lists back to their size before the call. getPayItem
' searches one loaded tree by exact Id, while SearchForPayItem scans the shared list with a
' trimmed, case-insensitive match. Payitem turns one item's attributes into an AutoCAD
' ResultBuffer of extended data records.
Imports System.Xml.Serialization
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.IO

<GeneratedCodeAttribute("xsd", "2.0.50727.42"), SerializableAttribute(),
 DesignerCategoryAttribute("code"),
 XmlTypeAttribute(AnonymousType:=True), XmlRootAttribute("PayitemDatabase", Namespace:="", IsNullable:=False)>
Public Class PayitemCategory
    Implements Collections.Generic.IEqualityComparer(Of Payitem)
    Private _sl As New SortedList

    Private _payItem() As Payitem

    Private _category() As PayitemCategory

    Private _title As String
    Private _icon As String

    <XmlIgnore()> Private _filename As String

    'this enumerates the entire database to just have a list of cad names
    <XmlIgnore()> Shared _PayItemNames As New List(Of String)

    ''' <summary>
    ''' Shared across all instances, so every database read in the process adds to the same list. It
    ''' stays parallel to _PayItemNames, with one entry per indexed item in the same order.
    ''' </summary>
    <XmlIgnore()> Shared _PayItemsList As New List(Of Payitem)


    Public Property Filename() As String
        Get
            Return _filename
        End Get
        Set(ByVal value As String)
            _filename = value
        End Set
    End Property

    ''' <summary>
    ''' Instance property over a shared field, so reading or replacing it through any instance
    ''' affects every instance.
    ''' </summary>
    Public Property PayItemNames() As List(Of String)
        Get
            Return _PayItemNames
        End Get
        Set(ByVal Value As List(Of String))
            _PayItemNames = Value
        End Set

    End Property

    Public Shared Property PayItemsList() As List(Of Payitem)
        Get
            Return _PayItemsList
        End Get
        Set(ByVal Value As List(Of Payitem))
            _PayItemsList = Value
        End Set

    End Property

    <XmlElementAttribute("PayItem", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property PayItems() As Payitem()
        Get
            Return Me._payItem
        End Get
        Set(ByVal value As Payitem())
            Me._payItem = value
        End Set
    End Property

    <XmlElementAttribute("Category")> _
    Public Property Categories() As PayitemCategory()
        Get
            Return Me._category
        End Get
        Set(ByVal value As PayitemCategory())
            Me._category = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property Title() As String
        Get
            Return Me._title
        End Get
        Set(ByVal value As String)
            Me._title = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
    Public Property Icon() As String
        Get
            Return Me._icon
        End Get
        Set(ByVal value As String)
            Me._icon = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the database from XML.
    ''' </summary>
    Public Shared Function Read(ByVal InputName As String) As PayitemCategory

        'system.xml.serialize requires the enumerated names of the members be upper case, ie. Structure, Pipe, etc...

        Dim rc As PayitemCategory
        ' These are the sizes before this read. The cleanup below removes only what this call
        ' appended, so items from earlier successful reads stay.
        Dim nameCount As Integer = _PayItemNames.Count
        Dim itemCount As Integer = _PayItemsList.Count
        Try

            Using fs As New FileStream(InputName, FileMode.Open, FileAccess.Read)

                Dim xmlstream As New XmlSerializer(GetType(PayitemCategory))
                rc = CType(xmlstream.Deserialize(fs), PayitemCategory)
                ' Set after deserializing because the field is XML-ignored and never comes from
                ' the file.
                rc.Filename = InputName


                ' Only items inside nested categories are indexed. PayItems placed directly on the
                ' root element are not added to the shared lists.
                If rc.Categories IsNot Nothing Then rc.RecurseCategories(rc.Categories)
                Return rc
            End Using
        Catch ex As FileNotFoundException
            ' non fatal

        Catch ex As Exception
            ' non fatal
        End Try

        ' Items indexed before the failure are taken off the shared lists again.
        _PayItemNames.RemoveRange(nameCount, _PayItemNames.Count - nameCount)
        ' Reached only when an exception was caught, since the success path returns inside the
        ' Using block. If earlier reads stored 5 items and this one added 3 before failing,
        ' RemoveRange(5, 3) restores the count to 5.
        _PayItemsList.RemoveRange(itemCount, _PayItemsList.Count - itemCount)
        Return Nothing
    End Function

    Private Sub RecurseCategories(ByVal categories() As PayitemCategory)
        For Each cat As PayitemCategory In categories
            RecurseCategory(cat)
        Next
    End Sub
    ''' <summary>
    ''' Post-order walk: a category's subcategories are indexed before its own items, so if A
    ''' contains B, B's items come ahead of A's in the shared lists.
    ''' </summary>
    Private Sub RecurseCategory(ByVal category As PayitemCategory)
        If Not category.Categories Is Nothing Then
            For Each cat As PayitemCategory In category.Categories
                RecurseCategory(cat)
            Next
        End If
        RecursePayitems(category)
    End Sub
    ''' <summary>
    ''' Appends to both shared lists together, keeping their indexes aligned. Duplicate Ids are
    ''' appended again, not merged.
    ''' </summary>
    Private Sub RecursePayitems(ByVal category As PayitemCategory)
        If Not category.PayItems Is Nothing Then
            For Each payitem As Payitem In category.PayItems
                'just fill the list.
                PayItemNames.Add(payitem.Attributes.Id)
                PayItemsList.Add(payitem)
            Next
        End If
    End Sub

    ''' <summary>
    '''   Look for a payitem in this database.
    ''' </summary>
    Public Function getPayItem(ByVal PayItemName As String) As Payitem

        Dim my_pi As Payitem = Nothing

        ' Searches top-level categories in document order and stops at the first hit. The root's
        ' own PayItems are not searched.
        For Each categ As PayitemCategory In Me.Categories

            my_pi = RecurseCategories(categ, PayItemName)

            If Not my_pi Is Nothing Then
                Exit For
            End If

        Next

        Return my_pi

    End Function

    ''' <summary>
    ''' Subcategories are tried before the category's own items, so the first match in post-order
    ''' wins and a duplicate Id in a subcategory is returned ahead of one in its parent.
    ''' </summary>
    Private Function RecurseCategories(ByVal category As PayitemCategory, ByVal piname As String) As Payitem
        'recursive search for the payitem in this database

        Dim my_pi As Payitem = Nothing

        If category.Categories IsNot Nothing Then

            For Each mycategory As PayitemCategory In category.Categories
                my_pi = RecurseCategories(mycategory, piname)

                If Not my_pi Is Nothing Then
                    Return my_pi
                End If
            Next
            '  called if we recurse to the bottom of the category as well as if the incoming category does not have categories.
        End If


        my_pi = RecursePayitems(category, piname)

        Return my_pi


    End Function
    Private Function RecursePayitems(ByVal category As PayitemCategory, ByVal piname As String) As Payitem
        ' called if we recurse to the bottom of the category as well as if the incoming category does not have categories.
        If category.PayItems IsNot Nothing Then
            For Each candidate As Payitem In category.PayItems
                ' Exact, case-sensitive comparison with no trimming, unlike Equals below, so "P-1"
                ' and "p-1 " do not match here.
                If candidate.Attributes.Id = piname Then
                    Return candidate
                End If
            Next
        End If
        Return Nothing
    End Function


    Public Function Equals(x As Payitem, y As Payitem) As Boolean Implements Collections.Generic.IEqualityComparer(Of Payitem).Equals
        ' Ids compare after trimming and upper-casing, so " p-1" and "P-1" count as equal.
        Return (Trim(x.Attributes.Id).ToUpper = Trim(y.Attributes.Id).ToUpper)
    End Function

    Public Function GetHashCode(obj As Payitem) As Integer Implements Collections.Generic.IEqualityComparer(Of Payitem).GetHashCode
        ' Every item gets the same hash, so any hashed lookup with this comparer puts all items in
        ' one bucket and decides by Equals alone.
        Return -1
    End Function

    ''' <summary>
    ''' Carries the sought Id into FindPayItem, since the Predicate delegate cannot take it as an
    ''' argument. It must be set before Find runs.
    ''' </summary>
    Dim FindPayItemName As String = ""

    Public Function SearchForPayItem(ByVal pi As Payitem) As Payitem
        'searches for a payitems present in the database but missing from the standard library of entities being managed.
        Dim equality As New PayitemCategory
        FindPayItemName = pi.Attributes.Id

        ' The fresh instance serves only as the comparer, and constructing it leaves the shared
        ' lists unchanged. Contains and Find both scan the shared list with the same trimmed,
        ' case-insensitive rule. Find therefore returns the first stored item with that Id, which
        ' may be a different object from pi.
        If PayItemsList.Contains(pi, equality) Then
            Return PayItemsList.Find(AddressOf FindPayItem)
        Else
            Return Nothing
        End If

    End Function

    Private Function FindPayItem(ByVal pi As Payitem) As Boolean
        Return Trim(pi.Attributes.Id).ToUpper = Trim(FindPayItemName).ToUpper

    End Function


End Class

<GeneratedCodeAttribute("xsd", "2.0.50727.42"), SerializableAttribute(), _
DesignerCategoryAttribute("code"), _
XmlTypeAttribute(AnonymousType:=True)> _
Public Class Payitem

    Private _attributes As New EntityAttributes
    Private _icon As String

    <XmlElementAttribute("Attributes", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property Attributes() As EntityAttributes
        Get
            Return Me._attributes
        End Get
        Set(ByVal value As EntityAttributes)
            Me._attributes = value
        End Set
    End Property

    <XmlAttributeAttribute()> _
 Public Property Icon() As String
        Get
            Return Me._icon
        End Get
        Set(ByVal value As String)
            Me._icon = value
        End Set
    End Property

    Private ReadOnly Property Count() As Integer
        Get
            ' The 11 counts the fixed name=value string records that ResultBuffer writes, PayItem
            ' through AlignmentName, plus one per adhoc. With 3 adhocs this gives 14. The extra
            ' records from LoadAdhocStringPairs are not counted.
            Dim itemCount As Integer = 11
            If Me.Attributes.Adhocs IsNot Nothing Then
                itemCount += Me.Attributes.Adhocs.Count
            End If
            Return itemCount
        End Get
    End Property


    ''' <summary>
    ''' Adds payitem attributes(all) to resultbuffer.
    ''' </summary>
    ''' <param name="AlignmentName">defaults to nothing.  if passed then set Payitem.Attributes.AlignmentName name to alignmentname.
    ''' this is used for crosssections known as surface profiles.</param>
    ''' <returns>Autodesk.AutoCAD.DatabaseServices.ResultBuffer</returns>
    Public Function ResultBuffer(Optional ByVal AlignmentName As String = Nothing) As Autodesk.AutoCAD.DatabaseServices.ResultBuffer
        Dim results As Autodesk.AutoCAD.DatabaseServices.ResultBuffer = Nothing
        Try
            ' Writes the name into the item's own attributes, so it persists on this Payitem after
            ' the call, not only in the buffer.
            If AlignmentName IsNot Nothing Then
                Me.Attributes.AlignmentName = AlignmentName
            End If

            results = New Autodesk.AutoCAD.DatabaseServices.ResultBuffer
            Dim adhocPairs As StringPairs = Nothing
            adhocPairs = LoadAdhocStringPairs(Me.Attributes)

            ' first record is the schema name
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1001, "ZalroRa"))
            ' In AutoCAD extended data, 1001 marks the application name, 1070 a 16-bit integer and
            ' 1000 a string. The count therefore precedes the string records that follow.
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1070, Me.Count))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "PayItem=" & Me.Attributes.Id))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "Description=" & Me.Attributes.Description))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "Layer=" & Me.Attributes.Layer))
            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "Block=" & Me.Attributes.Block))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "ComputeMethod=" & Me.Attributes.ComputeMethod))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "ComputeMethodType=" & Me.Attributes.ComputeMethodType))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "QuantityFactor=" & Me.Attributes.QuantityFactor))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "BlockScale=" & Me.Attributes.BlockScale))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "BlockLibrary=" & Me.Attributes.BlockLibrary))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "CategoryPath=" & Me.Attributes.CategoryPath))

            results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, "AlignmentName=" & Me.Attributes.AlignmentName))

            If Me.Attributes.Adhocs IsNot Nothing Then
                For Each s As Adhoc In Me.Attributes.Adhocs
                    ' Fields are joined with commas in the order name, type, locked, value. A
                    ' comma inside any field is not escaped.
                    Dim stmp As String = "adhoc=" & s.Name & "," & s.Type & "," & s.Locked & "," & s.Value
                    results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(1000, stmp))
                Next
            End If

            For Each pair As Object In adhocPairs
                ' Member access on Object is late-bound: String1 supplies the type code and
                ' String2 the value for each extra record.
                results.Add(New Autodesk.AutoCAD.DatabaseServices.TypedValue(pair.String1, pair.String2))
            Next

        Catch
        End Try

        ' Any exception is swallowed, so the caller may get Nothing or a buffer holding only the
        ' records added before the failure.
        Return results

    End Function


End Class
