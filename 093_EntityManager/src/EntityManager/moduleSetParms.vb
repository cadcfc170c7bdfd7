' Opens a modal parameter form for pay item entries whose adhoc data needs it. The parameterless
' overload gathers EntityAttributes from the checked rows of the selected pay item list when
' isSelectedPayitemList returns True. Otherwise it takes the selected rows of the list
' SelectedPayitem belongs to, first picking a row from the visible main or filtered list if none
' is set. The single-item overload wraps one entry, and all overloads end in the list overload,
' which shows one dialog per qualifying entry in list order.
Imports Autodesk.AutoCAD.ApplicationServices

Namespace EntityManager
Module moduleSetParms
    Private slParms As SortedList
    Private frmParms As formSetAllParms = Nothing
    Public Sub piAdhocsSetParms(ea As EntityAttributes)
        piAdhocsSetParms(New List(Of EntityAttributes) From {ea})
    End Sub
    Public Sub piAdhocsSetParms()
        Dim EAs As New List(Of EntityAttributes)
        If isSelectedPayitemList() = False Then
            ' A row is picked only when SelectedPayitem is missing or no longer belongs to a list;
            ' the first selected row of whichever list is visible is used.
            If SelectedPayitem Is Nothing OrElse SelectedPayitem.ListView Is Nothing Then
                If frmMain.ListViewPayitems.Visible Then
                    If frmMain.ListViewPayitems.SelectedItems.Count > 0 Then
                        SelectedPayitem = frmMain.ListViewPayitems.SelectedItems(0)
                    End If
                Else
                    If frmMain.ListViewFilteredPayitems.SelectedItems.Count > 0 Then
                        SelectedPayitem = frmMain.ListViewFilteredPayitems.SelectedItems(0)
                    End If
                End If
            End If
            If SelectedPayitem IsNot Nothing AndAlso SelectedPayitem.ListView IsNot Nothing Then
                ' Every selected row of that same list is gathered, not only SelectedPayitem
                ' itself.
                For Each lvi In SelectedPayitem.ListView.SelectedItems
                    If lvi.tag IsNot Nothing Then
                        Dim ea As EntityAttributes = TryCast(lvi.tag, EntityAttributes)
                        If ea IsNot Nothing Then
                            EAs.Add(ea)
                        End If
                    End If
                Next
            End If
        Else
            For Each lvi In frmMain.ListViewSelectedPayitems.CheckedItems
                If lvi.tag IsNot Nothing Then
                    Dim ea As EntityAttributes = TryCast(lvi.tag, EntityAttributes)
                    If ea IsNot Nothing Then
                        EAs.Add(ea)
                    End If
                End If
            Next
        End If
        piAdhocsSetParms(EAs)
    End Sub
    Public ModifiedAdhocs As New List(Of EntityAttributes.Adhoc)
    ''' <summary>
    ''' skip becomes True at the first adhoc of type 2 or 5 whose Locked value unquotes to "0", and
    ''' only then is the form shown for that entry; types 3, 4, 7 and all others have no effect.
    ''' </summary>
    Public Sub piAdhocsSetParms(EAs As List(Of EntityAttributes))
        For Each ea As EntityAttributes In EAs
            Dim skip As Boolean = False
            If ea.Adhocs IsNot Nothing Then
                For Each adhoc As EntityAttributes.Adhoc In ea.Adhocs
                    Select Case adhoc.Type
                        Case 2, 5
                            If Unquote(adhoc.Locked) = "0" Then
                                skip = True
                                Exit For
                            End If
                        Case 3
                        Case 4
                        Case 7
                    End Select
                Next
            End If
            If skip Then
                frmParms = New formSetAllParms(ea)
                ' The dialog blocks until closed, with the main form as owner; it is disposed each
                ' time, so every qualifying entry gets a fresh form.
                Application.ShowModalDialog(frmMain, frmParms)
                frmParms.Dispose()
            End If
        Next
    End Sub

End Module
End Namespace
