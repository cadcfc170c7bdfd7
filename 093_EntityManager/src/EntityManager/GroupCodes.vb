' Keeps a growable array of group records, each keyed by a pay item string and carrying a group
' code, a description, two comment lines and an obsolete flag with a date. Callers append records
' with Add and find them with getItem, which compares a key against each record's space-free Key,
' in array order. Merge folds one record's non-blank values into another in place. Count treats a
' missing array as empty, and Add depends on that to grow the array from Nothing.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports System
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Xml.Serialization
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Xml.Schema
Imports System.Windows.Forms


Namespace EntityManager
Public Class GroupCodes

    Public Class Source
        Public Const byPayitem As String = "BOE Payitem"
        Public Const byGroupDesc As String = "BOE Group"
        Public Const byAddedGroup As String = "Added"
        Public Const [Default] As String = "Default"
    End Class 'Source

    Public Class GroupItem
        Public Enum Fields
            PayItem         '1-1-13 from GroupNumber
            GroupNumber
            GroupDescription
            MasterUnit
            MasterDescription
            Obsolete
            ObsDate         '12-18-2016

        End Enum

        Private payItemField As String
        Private groupCodeField As New GroupCodeItem
        Private _Comments As New GroupComments
        Private _Obsolete As Boolean = False
        Private _ObsDate As String
        Private _Description As String
        Public Sub New(ByVal PayitemName As String)
            Me.PayItem = PayitemName
        End Sub
        Public Sub New()
        End Sub

        Public Property GroupCode() As GroupCodeItem
            Get
                Return Me.groupCodeField
            End Get
            Set(ByVal value As GroupCodeItem)
                Me.groupCodeField = value
            End Set
        End Property
        Public Property Comments() As GroupComments
            Get
                Return _Comments
            End Get
            Set(ByVal value As GroupComments)
                _Comments = value
            End Set
        End Property
        Public Property Obsolete() As Boolean
            Get
                Return _Obsolete
            End Get
            Set(ByVal value As Boolean)
                _Obsolete = value
            End Set
        End Property
        Public Property ObsDate() As String
            Get
                Return _ObsDate
            End Get
            Set(ByVal value As String)
                _ObsDate = value
            End Set
        End Property
        Public Property PayItem() As String
            Get
                Return payItemField
            End Get
            Set(ByVal value As String)
                ' Dashes become spaces before Compress runs, so "12-34" and "12 34" are stored
                ' alike. A Nothing value throws here because Replace is called on it.
                Me.payItemField = moduleUtilities.Compress(value.Replace("-", " "))
            End Set
        End Property
        Public Property Description() As String
            Get
                Return Me._Description
            End Get
            Set(ByVal value As String)
                Me._Description = value
            End Set
        End Property

        ''' <summary>
        ''' Every space left by the setter is removed, so getItem compares space-free strings. An
        ''' item made with the parameterless constructor has no PayItem, and reading its Key throws.
        ''' </summary>
        Public ReadOnly Property Key() As String
            Get
                Return PayItem.Replace(" ", "")
            End Get
        End Property

        Public Class GroupComments
            Private _c1 As String = ""
            Private _c2 As String = ""

            Public Property C1 As String
                Get
                    Return _c1
                End Get
                Set(value As String)
                    _c1 = value
                End Set
            End Property
            Public Property C2 As String
                Get
                    Return _c2
                End Get
                Set(value As String)
                    Me._c2 = value
                End Set
            End Property
        End Class 'GroupComments

        ''' <summary>
        ''' An incoming value wins when it is non-blank or when this item's value is blank, so a
        ''' blank incoming value never clears a filled one. Or does not short-circuit, so a Nothing
        ''' code on either item throws. The catch then returns this item with only
        ''' the earlier fields merged.
        ''' </summary>
        Public Function Merge(ByVal gc As GroupItem) As GroupItem
            Try
                If Me.GroupCode.Code.Trim = "" Or gc.GroupCode.Code.Trim <> "" Then Me.GroupCode = gc.GroupCode
                If String.IsNullOrWhiteSpace(Me.Description) Or Not String.IsNullOrWhiteSpace(gc.Description) Then Me.Description = gc.Description

                ' Only the comment strings are copied, so this item keeps its own GroupComments
                ' object.
                If Me.Comments.C1.Trim = "" Or gc.Comments.C1.Trim <> "" Then Me.Comments.C1 = gc.Comments.C1
                If Me.Comments.C2.Trim = "" Or gc.Comments.C2.Trim <> "" Then Me.Comments.C2 = gc.Comments.C2
            Catch ex As System.Exception
                Log.Error(gc.PayItem)
                Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
            ' The item the call was made on is changed in place and returned, including after a
            ' caught exception.
            Return Me
        End Function

    End Class 'GroupItem


    Public Const DefaultGroup = "Roadway"
    Public Const DefaultCode = "0200"

    ''' <summary>
    ''' This stays Nothing until the first Add, so Count and getItem must handle an absent array.
    ''' </summary>
    Private _groupCodes() As GroupItem
    Private CodesSortedList As New SortedList

    ''' <summary>
    '''     The group records.
    ''' </summary>    
    Public Property GroupItems() As GroupItem()
        Get
            Return Me._groupCodes
        End Get
        Set(ByVal value As GroupItem())
            Me._groupCodes = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the count of group items.
    ''' </summary>
    ''' <returns>Count of group items.</returns>
    Public Function Count() As Integer
        ' Returning 0 here instead of failing lets Add start from an empty collection.
        If Me.GroupItems Is Nothing Then
            Return 0
        Else
            Return Me.GroupItems.Count()
        End If
    End Function

    ''' <summary>
    ''' Appends a group item to the end of the array.
    ''' </summary>
    ''' <param name="value"></param>
    Public Sub Add(ByVal value As GroupItem)
        ' The upper bound is set to the old count, which adds one slot. With 2 items, ReDim sets
        ' bound 2 and length 3. Count() is then read again as 3, so the value lands at index 2,
        ' the new last slot.
        ReDim Preserve GroupItems(Me.Count())
        Me.GroupItems((Me.Count() - 1)) = value
    End Sub
    Public Function getItem(key As String) As GroupItem
        Try
            ' The first matching item in array order wins. If the array is Nothing, For Each
            ' throws, the error is logged, and Nothing is returned.
            For Each item In GroupItems
                If key = item.Key Then Return item
                ' This matches a key that carries one extra leading zero, so an item whose Key is
                ' "12" is also found by "012".
                If key = "0" & item.Key Then Return item
            Next
        Catch ex As System.Exception
            Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
        Return Nothing
    End Function

End Class

End Namespace
