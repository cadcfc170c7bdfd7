' Keeps a list of group items, each linking a pay item name to a group code, a description, two
' comment lines and obsolete details. Add grows the list one slot at a time. getItem finds an
' entry by its space-free key, with or without an extra leading zero. Merge lays the non-blank
' fields of another item over this one. GroupCodeItem pads codes to four characters, and its
' defaults "Roadway" and "0200" equal DefaultGroup and DefaultCode. Its Source default "Default"
' equals Source.Default.
Imports System.Xml.Serialization

Public Class GroupCodes
    Public Const DefaultGroup As String = "Roadway"
    Public Const DefaultCode As String = "0200"

    Dim _groupCodes() As GroupItem
    Private CodesSortedList As New SortedList
    Public Property GroupItems() As GroupItem()
        Get
            Return _groupCodes
        End Get
        Set(ByVal value As GroupItem())
            _groupCodes = value
        End Set
    End Property
    Public Function Count() As Integer
        If GroupItems Is Nothing Then Return 0
        Return GroupItems.Count
    End Function
    Public Sub Add(value As GroupItem)
        ' Count gives the old length, which becomes the new upper bound. Count - 1 on the next
        ' line is then the new last slot.
        ReDim Preserve GroupItems(Count)
        GroupItems(Count - 1) = value
    End Sub

    Public Class Source
        Public Const byPayitem As String = "BOE Payitem"
        Public Const byGroupDesc As String = "BOE Group"
        Public Const byAddedGroup As String = "Added"
        Public Const [Default] As String = "Default"
    End Class

    Public Class GroupItem
        Public Enum Fields
            PayItem
            GroupNumber
            GroupDescription
            MasterUnit
            MasterDescription
            Obsolete
            ObsDate
        End Enum
        Dim payItemField As String
        ''' <summary>
        ''' Starts as a new GroupCodeItem, so GroupCode.Code can be read on a fresh item unless
        ''' someone assigns Nothing.
        ''' </summary>
        Dim groupCodeField As New GroupCodeItem
        Public Sub New(PayitemName As String)
            PayItem = PayitemName
        End Sub
        Public Sub New()

        End Sub
        Public Property GroupCode() As GroupCodeItem
            Get
                Return groupCodeField
            End Get
            Set(ByVal value As GroupCodeItem)
                groupCodeField = value
            End Set
        End Property
        Public Property Comments() As GroupComments
            Get
                Return _Comments
            End Get
            Set(value As GroupComments)
                _Comments = value
            End Set
        End Property
        Public Class GroupComments
            Property C1 As String = ""
            Property C2 As String = ""
        End Class
        ''' <summary>
        ''' Starts with C1 and C2 as "", so Merge can trim them on a fresh item.
        ''' </summary>
        Private _Comments As New GroupComments
        Private _Obsolete As Boolean = False
        Public Property Obsolete() As Boolean
            Get
                Return _Obsolete
            End Get
            Set(value As Boolean)
                _Obsolete = value
            End Set
        End Property
        Private _ObsDate As String
        Public Property ObsDate() As String
            Get
                Return _ObsDate
            End Get
            Set(value As String)
                _ObsDate = value
            End Set
        End Property
        Private _Description As String
        Public Property PayItem() As String
            Get
                Return payItemField
            End Get
            Set(ByVal value As String)
                ' Dashes become spaces before Compress runs. A Nothing value throws here.
                payItemField = Compress(value.Replace("-", " "))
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
        Public ReadOnly Property Key() As String
            Get
                ' Unlike the pay item key in GEOPayItems, this key removes spaces but is not
                ' uppercased, so getItem matches case-sensitively.
                Return PayItem.Replace(" ", "")
            End Get
        End Property
        ''' <summary>
        ''' Takes each field from gc unless gc's is blank: own "X" with gc "" keeps "X", while gc
        ''' "Y" gives "Y". Or evaluates both sides, so a Nothing code or comment throws and the Catch
        ''' leaves the later fields unmerged. GroupCode becomes the same object as gc's.
        ''' </summary>
        Public Function Merge(gc As GroupItem) As GroupItem
            Try
                If GroupCode.Code.Trim = "" Or gc.GroupCode.Code.Trim <> "" Then GroupCode = gc.GroupCode
                If String.IsNullOrWhiteSpace(Description) Or Not String.IsNullOrWhiteSpace(gc.Description) Then Description = gc.Description
                If Comments.C1.Trim = "" Or gc.Comments.C1.Trim <> "" Then Comments.C1 = gc.Comments.C1
                If Comments.C2.Trim = "" Or gc.Comments.C2.Trim <> "" Then Comments.C2 = gc.Comments.C2
            Catch ex As Exception

            End Try
            ' Returns this same instance after changing it, not a new merged object.
            Return Me
        End Function

    End Class

    ''' <summary>
    ''' Scans the items in order and checks both key forms against each item before moving on. An
    ''' item matched only through the leading zero can therefore win over a later exact match. Key
    ''' "0123" matches an item whose Key is "123". A Nothing list throws inside the Try and returns
    ''' Nothing.
    ''' </summary>
    Function getItem(key As String) As GroupItem
        Try
            For Each item In GroupItems
                If key = item.Key Then Return item
                If key = "0" & item.Key Then Return item
            Next
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

End Class
Public Class GroupCodeItem
    Public Property Name As String = "Roadway"
    Private _Code As String = "0200"
    Public Property Code As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            ' Pads to four characters: "" becomes the default "0200", "7" becomes "0007" and "12"
            ' becomes "0012". Values of four or more characters are kept as given. Nothing throws
            ' on Length.
            Select Case value.Length
                Case 0
                    _Code = "0200"
                Case 1
                    _Code = "000" & value
                Case 2
                    _Code = "00" & value
                Case 3
                    _Code = "0" & value
                Case Else
                    _Code = value
            End Select
        End Set
    End Property
    Public Property Source As String = "Default"
    Public Property Matches As String = ""
End Class
