' Models a pay-item catalog read from XML as nested categories that hold pay items, and looks
' items up by their attribute Id. Read deserializes a file straight into a PayitemCategory and
' walks every subcategory. It appends each pay item and its Id to two shared lists that accumulate
' across all files read. On failure, it trims those lists back and returns Nothing. getPayItem
' searches one instance's category tree depth-first by exact Id, while SearchForPayItem searches
' the shared list using a trimmed, case-insensitive Id rule that the class also provides as an
' IEqualityComparer.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports System.Xml.Serialization

#Region "AutoCAD Namespaces"

#End Region

''' <summary>
''' Root shape with top-level Category elements and an Icon attribute. Read deserializes
''' PayitemCategory instead, which maps to the same root element name.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
 System.SerializableAttribute(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
 System.Xml.Serialization.XmlRootAttribute([Namespace]:="", IsNullable:=False)> _
Public Class PayitemDatabase

#Region "Members"

    Private _category() As PayitemCategory
    Private _icon As String

#End Region

#Region "Properties"

    <System.Xml.Serialization.XmlElementAttribute("Category")> _
    Public Property Category() As PayitemCategory()
        Get
            Return Me._category
        End Get
        Set(ByVal value As PayitemCategory())
            Me._category = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Icon() As String
        Get
            Return Me._icon
        End Get
        Set(ByVal value As String)
            Me._icon = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Acts both as a category node and, through its XmlRoot named PayitemDatabase, as the root of a
''' whole catalog file. It also serves as its own pay-item comparer.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
    System.SerializableAttribute(), _
    System.ComponentModel.DesignerCategoryAttribute("code"), _
    System.Xml.Serialization.XmlTypeAttribute(AnonymousType:=True), _
    System.Xml.Serialization.XmlRootAttribute("PayitemDatabase", [Namespace]:="", IsNullable:=False)> _
    Public Class PayitemCategory
    Implements System.Collections.Generic.IEqualityComparer(Of Payitem)

#Region "Members"

    Private _sl As New SortedList
    Private _payItem() As Payitem
    Private _category() As PayitemCategory
    Private _title As String
    Private _icon As String

    <XmlIgnore()>
    Private _filename As String
    Private FindPayItemName As String = ""

    ''' <summary>
    ''' Shared by all instances and never cleared by Read, so reading a second file appends to the
    ''' items from the first.
    ''' </summary>
    <XmlIgnore()>
    Shared _PayItemNames As New System.Collections.Generic.List(Of String)
    <XmlIgnore()>
    Shared _PayItemsList As New System.Collections.Generic.List(Of Payitem)

#End Region


    Property Filename() As String
        Get
            Return _filename
        End Get
        Set(ByVal value As String)
            _filename = value
        End Set
    End Property

    ''' <summary>
    ''' An instance property over a shared list, so assigning through any instance replaces the list
    ''' for all of them.
    ''' </summary>
    Property PayItemNames() As Generic.List(Of String)
        Get
            Return _PayItemNames
        End Get
        Set(ByVal value As Generic.List(Of String))
            _PayItemNames = value
        End Set
    End Property

    Shared Property PayItemsList() As Generic.List(Of Payitem)
        Get
            Return _PayItemsList
        End Get
        Set(ByVal value As Generic.List(Of Payitem))
            _PayItemsList = value
        End Set
    End Property

#Region "Properties"

    <System.Xml.Serialization.XmlElementAttribute("PayItem", Form:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public Property PayItems() As Payitem()
        Get
            Return Me._payItem
        End Get
        Set(ByVal value As Payitem())
            Me._payItem = value
        End Set
    End Property

    <System.Xml.Serialization.XmlElementAttribute("Category")> _
    Public Property Categories() As PayitemCategory()
        Get
            Return Me._category
        End Get
        Set(ByVal value As PayitemCategory())
            Me._category = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Title() As String
        Get
            Return Me._title
        End Get
        Set(ByVal value As String)
            Me._title = value
        End Set
    End Property

    <System.Xml.Serialization.XmlAttributeAttribute()> _
    Public Property Icon() As String
        Get
            Return Me._icon
        End Get
        Set(ByVal value As String)
            Me._icon = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns Nothing on any failure: a missing file, bad XML, or a pay item without Attributes.
    ''' Items indexed before the failure are removed from the shared lists.
    ''' </summary>
    Shared Function Read(ByVal InputName As String) As PayitemCategory
        ' The counts are taken before reading so that a failure part way through can trim back to
        ' exactly this point.
        Dim nameCount As Integer = _PayItemNames.Count
        Dim itemCount As Integer = _PayItemsList.Count
        Try
            Using sr As New FileStream(InputName, FileMode.Open, FileAccess.Read)

                Dim Serial As New XmlSerializer(GetType(PayitemCategory))
                Dim rootCategory As PayitemCategory
                rootCategory = CType(Serial.Deserialize(sr), PayitemCategory)

                rootCategory.Filename = InputName

                Dim cats() As PayitemCategory = rootCategory.Categories
                ' Only subcategories are walked, so pay items placed directly under the root
                ' category are not added to the shared lists. A pay item without Attributes throws
                ' during the walk, which leads to the rollback below.
                If cats IsNot Nothing Then rootCategory.RecurseCategories(cats)

                Return rootCategory
            End Using

        Catch enf As FileNotFoundException
            System.Diagnostics.Debug.WriteLine(enf.Message)
        Catch ex As System.Exception
            System.Diagnostics.Debug.WriteLine(ex.ToString())
        End Try

        ' Reached only on failure, because success returns inside the Using. The ranges removed
        ' are exactly the entries appended by this call.
        _PayItemNames.RemoveRange(nameCount, _PayItemNames.Count - nameCount)
        _PayItemsList.RemoveRange(itemCount, _PayItemsList.Count - itemCount)

        Return Nothing

    End Function

    Private Sub RecurseCategories(ByVal categories() As PayitemCategory)
        For Each cat As PayitemCategory In categories
            RecurseCategory(cat)
        Next
    End Sub

    ''' <summary>
    ''' Children are visited before the category's own items, so deeper items come first in the
    ''' shared lists.
    ''' </summary>
    Private Sub RecurseCategory(ByVal category As PayitemCategory)
        If Not category.Categories Is Nothing Then
            For Each cat As PayitemCategory In category.Categories
                RecurseCategory(cat)
            Next

        End If

        RecursePayitems(category)

    End Sub
    Private Sub RecursePayitems(ByVal category As PayitemCategory)
        If Not category.PayItems Is Nothing Then
            For Each pi As Payitem In category.PayItems
                PayItemNames.Add(pi.Attributes.Id)
                PayItemsList.Add(pi)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Categories must be non-null, since For Each over Nothing throws. Returns the first item, in
    ''' depth-first order, whose Id equals the name exactly, or Nothing. This instance's own
    ''' PayItems array is not searched.
    ''' </summary>
    Public Function getPayItem(ByVal PayItemName As String) As Payitem
        Dim pi As Payitem = Nothing
        For Each cat As PayitemCategory In Categories
            pi = RecurseCategories(cat, PayItemName)
            If Not pi Is Nothing Then
                Exit For
            End If
        Next

        Return pi

    End Function
    Private Function RecurseCategories(ByVal category As PayitemCategory, ByVal piname As String) As Payitem
        Dim pi As Payitem = Nothing
        If Not category.Categories Is Nothing Then

            For Each cat As PayitemCategory In category.Categories
                pi = RecurseCategories(cat, piname)
                If Not pi Is Nothing Then
                    Return pi
                End If
            Next

        End If

        pi = RecursePayitems(category, piname)

        Return pi

    End Function
    Private Function RecursePayitems(ByVal category As PayitemCategory, ByVal piname As String) As Payitem
        If Not category.PayItems Is Nothing Then
            For Each pi As Payitem In category.PayItems
                ' Exact, case-sensitive comparison, unlike the trimmed, upper-cased match used by
                ' SearchForPayItem.
                If pi.Attributes.Id = piname Then
                    Return pi
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Items match when their Ids agree after trimming and upper-casing. For example, " ab-1"
    ''' equals "AB-1 ".
    ''' </summary>
    Public Overloads Function Equals(ByVal x As Payitem,
                                     ByVal y As Payitem) As Boolean _
                            Implements Generic.IEqualityComparer(Of Payitem).Equals

        Return Trim(x.Attributes.Id).ToUpper = Trim(y.Attributes.Id).ToUpper

    End Function

    Public Overloads Function GetHashCode(ByVal obj As Payitem) As Integer Implements Generic.IEqualityComparer(Of Payitem).GetHashCode
        ' Every item hashes to the same value, so hash-based users fall back to Equals for each
        ' comparison and keep the trimmed, case-insensitive rule.
        Return -1
    End Function

    ''' <summary>
    ''' A new PayitemCategory is created only to act as the comparer. The Id is stored first because
    ''' the FindPayItem predicate reads it from this instance. Contains and Find apply the same
    ''' rule, so Find returns the first matching item in the shared list.
    ''' </summary>
    Public Function SearchForPayItem(ByVal pi As Payitem) As Payitem
        Dim pic As New PayitemCategory

        FindPayItemName = pi.Attributes.Id

        Dim Found As Boolean = PayItemsList.Contains(pi, pic)
        If Found Then
            Return PayItemsList.Find(AddressOf FindPayItem)
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Predicate for List.Find, comparing against the Id that SearchForPayItem saved.
    ''' </summary>
    Private Function FindPayItem(ByVal pi As Payitem) As Boolean
        Return Trim(pi.Attributes.Id).ToUpper = Trim(FindPayItemName).ToUpper

    End Function

#End Region

End Class
