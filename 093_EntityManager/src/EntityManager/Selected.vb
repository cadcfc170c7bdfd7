' Keeps selected items in a SortedList ordered by each item's index and exposes the first and last
' entries through small wrapper objects. SelectedItem pairs a display name with an AutoCAD
' ObjectId.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Public Class Selected

    Private _items As New SortedList

    Public Sub New()

    End Sub

    ''' <summary>
    ''' SelectedItems is late bound: each element must expose an index member, which becomes its
    ''' sort key. A repeated index makes SortedList.Add throw.
    ''' </summary>
    Public Sub New(ByVal SelectedItems)

        For Each Item In SelectedItems
            Me.Items.Add(Item.index, Item)
        Next

    End Sub

    Public Property Items() As SortedList
        Get
            Return _items
        End Get
        Set(value As SortedList)
            _items = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the lowest-keyed entry of the list it wraps. It holds a reference, so later changes to
    ''' that list show through. Value throws on an empty list.
    ''' </summary>
    Public Class slFirst

        Private _sl As SortedList

        Sub New()

        End Sub

        Public Sub New(ByVal sl As SortedList)
            _sl = sl
        End Sub

        Public ReadOnly Property Index

            Get
                Return CInt(_sl.Keys.Cast(Of Object)()(0))
            End Get

        End Property

        Public ReadOnly Property Value

            Get
                Return _sl.GetByIndex(0)
            End Get

        End Property

    End Class

    ''' <summary>
    ''' Counterpart of slFirst for the highest key, found at position Count - 1.
    ''' </summary>
    Public Class slLast

        Private _sl As SortedList

        Sub New()

        End Sub

        Public Sub New(ByVal sl As SortedList)
            _sl = sl
        End Sub

        Public ReadOnly Property Index

            Get
                Return CInt(_sl.Keys.Cast(Of Object)()(_sl.Count - 1))
            End Get

        End Property

        Public ReadOnly Property Value

            Get
                Return _sl.GetByIndex(_sl.Count - 1)
            End Get

        End Property

    End Class

    Private _first As slFirst

    ''' <summary>
    ''' A new wrapper is built on each call over the current Items list.
    ''' </summary>
    Public ReadOnly Property First() As slFirst
        Get
            Return New slFirst(Items)
        End Get
    End Property

    Public ReadOnly Property Last() As slLast
        Get
            Return New slLast(Items)
        End Get
    End Property

End Class

Public Class SelectedItem

    Private _objID As ObjectId

    Public Sub New()

    End Sub

    Public Sub New(Name As String, sObjectId As ObjectId)

        Me.Name = Name
        Me.sObjectId = sObjectId

    End Sub

    Public Property Name As String

    Public Property sObjectId As ObjectId
        Get
            Return _objID
        End Get
        Set(value As ObjectId)
            _objID = value
        End Set
    End Property

    ''' <summary>
    ''' Returning Name lets list controls display the item by its name.
    ''' </summary>
    Public Overrides Function ToString() As String

        Return Name

    End Function

End Class
End namespace
