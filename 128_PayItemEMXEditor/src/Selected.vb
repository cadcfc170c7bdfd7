' Keeps selected objects in a SortedList keyed by each object's index, so First and Last give the
' lowest and highest index and the object stored under it.
Imports System.Linq
Imports System.Xml.Serialization
Imports System


Public Class Selected
#Region "Variables"
    Private _items As New SortedList()
    Private _first As Selected.slFirst

#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
#End Region

#Region "Properties"
    Public Property Items() As SortedList
        Get
            Return _items
        End Get
        Set(ByVal scr As SortedList)
            _items = scr
        End Set
    End Property

    ''' <summary>
    ''' Each access wraps the live list in a new slFirst, so it reflects later changes to Items; on
    ''' an empty list its Index and Value throw.
    ''' </summary>
    Public ReadOnly Property First() As Selected.slFirst
        Get
            Return New Selected.slFirst(Items)
        End Get
    End Property

    Public ReadOnly Property Last() As Selected.slLast
        Get
            Return New Selected.slLast(Items)
        End Get
    End Property

    Public Class slFirst
        Private _sl As SortedList

        ''' <summary>
        ''' Converts the key with CInt, so keys must be numeric.
        ''' </summary>
        Public ReadOnly Property Index() As Object
            Get
                Return CInt(_sl.Keys(0))
            End Get
        End Property

        Public ReadOnly Property Value() As Object
            Get
                Return _sl.GetByIndex(0)
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal sl As SortedList)
            _sl = sl
        End Sub

    End Class

    Public Class slLast
        Private _sl As SortedList

        Public ReadOnly Property Index() As Object
            Get
                Return CInt(_sl.Keys(_sl.Count - 1))
            End Get
        End Property

        Public ReadOnly Property Value() As Object
            Get
                Return _sl.GetByIndex(_sl.Count - 1)
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal sl As SortedList)
            _sl = sl
        End Sub
    End Class

#End Region
    ''' <summary>
    ''' Reads index late-bound from each element, so any enumerable of objects with an index member
    ''' works; a repeated index makes SortedList.Add throw.
    ''' </summary>
    Public Sub New(ByVal SelectedItems As Object)

        For Each si In SelectedItems
            Items.Add(si.index, si)
        Next

    End Sub
#Region "Sub-Routines & Functions"

#End Region


End Class
