Imports System.Collections
Imports System.Windows.Forms

Namespace EntityManager
''' <summary>
''' This class is an implementation of the 'IComparer' interface.
''' </summary>
Public Class ListViewTextComparer
    Implements IComparer
    ''' <summary>
    ''' Sorts rows by the text of one subitem column. Direction is read from lv.Sorting on every
    ''' call, so set Sorting before calling Sort.
    ''' </summary>
    Private col As Integer = 0

    ''' <summary>
    ''' Class constructor.  
    ''' </summary>
    ''' <param name="column"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal column As Integer, ByVal listview As ListView)
        col = column
        lv = listview
    End Sub
    Dim lv As ListView

    ''' <summary>
    ''' This method is inherited from the 'IComparer' interface.  It compares the two objects
    ''' passed.
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns>
    '''    Less than zero - x is less than y.
    '''    Zero - x equals y.
    '''    Greater than zero - x is greater than y.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
            Implements IComparer.Compare

        Dim returnVal As Integer
        ' These reads sit outside the Try, so a row with fewer subitems than col throws to the
        ' caller.
        Dim item1 As String = CType(x, ListViewItem).SubItems(col).Text
        Dim item2 As String = CType(y, ListViewItem).SubItems(col).Text

        Try
            If lv.Sorting = SortOrder.Ascending Then
                returnVal = String.Compare(item1, item2)
            Else
                returnVal = String.Compare(item1, item2) * -1
            End If

        Catch ex As Exception
            ' A failed comparison counts as equal.
            Return 0
        End Try

        Return returnVal

    End Function

End Class
''' <summary>
''' Like ListViewTextComparer, but columns 4 and 5 are compared as dates.
''' </summary>
Public Class ListViewItemComparer
    Implements IComparer
    Private col As Integer = 0

    ''' <summary>
    ''' Class constructor.  
    ''' </summary>
    ''' <param name="column"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal column As Integer, ByVal listview As ListView)
        col = column
        lv = listview
    End Sub
    Dim lv As ListView

    ''' <summary>
    ''' This method is inherited from the 'IComparer' interface.  It compares the two objects
    ''' passed.
    ''' </summary>
    ''' <param name="x"></param>
    ''' <param name="y"></param>
    ''' <returns>
    '''    Less than zero - x is less than y.
    '''    Zero - x equals y.
    '''    Greater than zero - x is greater than y.
    ''' </returns>
    ''' <remarks></remarks>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
            Implements IComparer.Compare

        Dim returnVal As Integer
        Dim item1 As String = CType(x, ListViewItem).SubItems(col).Text
        Dim item2 As String = CType(y, ListViewItem).SubItems(col).Text

        '' Determine whether the type being compared is a date type.
        Try
            If col = 5 Or col = 4 Then
                If lv.Sorting = SortOrder.Ascending Then
                    returnVal = CompareDate(item1, item2)
                Else
                    returnVal = CompareDate(item1, item2) * -1
                End If

            Else
                If lv.Sorting = SortOrder.Ascending Then
                    returnVal = String.Compare(item1, item2)
                Else
                    returnVal = String.Compare(item1, item2) * -1
                End If
            End If

        Catch ex As Exception
            Return 0
        End Try

        Return returnVal

    End Function

    ''' <summary>
    ''' Expects month/day/year text and rebuilds it as zero-padded year, month, day, so text order
    ''' equals date order. Month 3 pads to "03" and sorts before 12.
    ''' </summary>
    Private Function CompareDate(ByVal Date1 As String, ByVal Date2 As String) As Integer

        Dim sortDate1 As String
        Dim sortDate2 As String

        Try
            'change to sortable date string "yyyymmdd"
            Dim ActDate() As String
            ActDate = Split(Date1, "/")

            Dim ExcDate() As String
            ExcDate = Split(Date2, "/")

            sortDate1 = CInt(ActDate(2)).ToString("0000") & _
                CInt(ActDate(0)).ToString("00") & _
                CInt(ActDate(1)).ToString("00")

            sortDate2 = CInt(ExcDate(2)).ToString("0000") & _
                CInt(ExcDate(0)).ToString("00") & _
                CInt(ExcDate(1)).ToString("00")
            Return String.Compare(sortDate1, sortDate2)
        Catch ex As Exception
            ' Text without three numeric parts makes the pair compare as equal instead of stopping
            ' the sort.
            Return 0
        End Try

    End Function

    Private Enum DateOrder As Integer
        Month
        Day
        Year
    End Enum

End Class
End Namespace
