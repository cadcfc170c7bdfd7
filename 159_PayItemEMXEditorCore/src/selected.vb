' Holds a set of selected items in a SortedList keyed by each item's index, which keeps them in
' ascending order. First and Last return small views of the lowest- and highest-keyed entries.
Imports System.Collections.Generic
Imports System.Data
Public Class Selected

    Public Sub New()
        _items = New SortedList
    End Sub

    ''' <summary>
    ''' Reads each item's index late-bound. A duplicate index makes SortedList.Add throw.
    ''' </summary>
    Public Sub New(SelectedItems As Object)
        _items = New SortedList
        For Each item In SelectedItems
            Items.Add(item.index, item)
        Next
    End Sub

    Public Property Items As SortedList
        Get
            Return _items
        End Get
        Set(value As SortedList)
            _items = value
        End Set
    End Property

    ''' <summary>
    ''' Each access wraps the live list, so the view reflects later changes.
    ''' </summary>
    Public ReadOnly Property First As slFirst
        Get
            Return New slFirst(Items)
        End Get
    End Property

    Public ReadOnly Property Last As slLast
        Get
            Return New slLast(Items)
        End Get
    End Property

    Private _items As SortedList
    Private _first As slFirst

    Public Class slFirst
        Public Sub New()
        End Sub
        Public Sub New(sl As SortedList)
            _sl = sl
        End Sub
        Public ReadOnly Property Index As Object
            Get
                ' Throws on an empty list, whereas Value returns Nothing.
                Return CInt(_sl.Keys.Cast(Of Object)()(0))
            End Get
        End Property
        Public ReadOnly Property Value As Object
            Get
                If _sl.Count = 0 Then Return Nothing
                Return _sl.GetByIndex(0)
            End Get
        End Property

        Private _sl As SortedList
    End Class


    Public Class slLast
        Public Sub New()
        End Sub
        Public Sub New(sl As SortedList)
            _sl = sl
        End Sub
        Public ReadOnly Property Index As Object
            Get
                ' The key at position Count - 1 is the highest index, because SortedList keeps
                ' keys ordered.
                Return CInt(_sl.Keys.Cast(Of Object)()(_sl.Count - 1))
            End Get
        End Property
        Public ReadOnly Property Value As Object
            Get
                If _sl.Count = 0 Then Return Nothing
                Return _sl.GetByIndex(_sl.Count - 1)
            End Get
        End Property

        Private _sl As SortedList
    End Class


End Class
