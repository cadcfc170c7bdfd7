' Opens the parameter dialog for pay items that have an unlocked adhoc or markup attribute. The
' parameterless overload collects EntityAttributes from the checked rows of the selected-payitems
' list when that list is active, and otherwise from the selected rows of whichever pay-item list
' view is visible. The single-entity overload wraps one item in a list. Both end in the list
' overload, which shows one modal dialog per qualifying entity, one after another.
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports Autodesk.AutoCAD.Runtime

Namespace EntityManagerCore
Module moduleSetParms
    Private slParms As SortedList
    ''' <summary>
    ''' Holds the dialog only while it is shown and is set back to Nothing afterwards.
    ''' </summary>
    Private frmParms As formSetAllParms = Nothing

    Public ModifiedAdhocs As New List(Of EntityAttributes.Adhoc)

    Sub piAdhocsSetParms(ea As EntityAttributes)
        Dim EAs As New List(Of EntityAttributes)
        EAs.Add(ea)
        piAdhocsSetParms(EAs)
    End Sub
    ''' <summary>
    ''' set attributes of one or more payitems
    ''' </summary>
    ''' <remarks></remarks>
    Sub piAdhocsSetParms()
        Dim listviewItem As Object
        Dim EAs As New List(Of EntityAttributes)
        Dim EA As EntityAttributes

        If Not isSelectedPayitemList() Then
            ' Falls back to the first selected row of the visible list when no pay item is
            ' remembered, or when the remembered item has been removed from its list view.
            If SelectedPayitem Is Nothing OrElse SelectedPayitem.ListView Is Nothing Then
                If frmMain.ListViewPayitems.Visible Then
                    If frmMain.ListViewPayitems.SelectedItems.Count > 0 Then
                        ' This updates the shared SelectedPayitem, so later calls start from this
                        ' row.
                        SelectedPayitem = frmMain.ListViewPayitems.SelectedItems(0)
                    End If
                Else
                    If frmMain.ListViewFilteredPayitems.SelectedItems.Count > 0 Then
                        SelectedPayitem = frmMain.ListViewFilteredPayitems.SelectedItems(0)
                    End If
                End If
            End If


            If SelectedPayitem IsNot Nothing AndAlso SelectedPayitem.ListView IsNot Nothing Then

                ' Every selected row of that item's list view is collected, not just
                ' SelectedPayitem, and rows whose Tag is not EntityAttributes are skipped.
                For Each listviewItem In SelectedPayitem.ListView.SelectedItems
                    If listviewItem.tag IsNot Nothing Then
                        EA = TryCast(listviewItem.tag, EntityAttributes)
                        If EA IsNot Nothing Then
                            EAs.Add(EA)
                        End If
                    End If
                Next
            End If
        Else
            ' In the selected-payitems list, checked rows rather than highlighted ones decide
            ' which entities are edited.
            For Each listviewItem In frmMain.ListViewSelectedPayitems.CheckedItems
                If listviewItem.tag IsNot Nothing Then
                    EA = TryCast(listviewItem.tag, EntityAttributes)

                    If EA IsNot Nothing Then
                        EAs.Add(EA)
                    End If
                End If
            Next
        End If

        ' If nothing was collected, EAs is empty and no dialog is shown.
        piAdhocsSetParms(EAs)

    End Sub

    Sub piAdhocsSetParms(EAs As List(Of EntityAttributes))
        Dim parms As Boolean

        For Each EA As EntityAttributes In EAs
            ' got to check all makups for all entities whether they have the locked parms
            ' previously it only checked the first entity
            ' if the first entity's markups does not have any ADHOCS defined, all entities were skipped !!!
            ' now made the loop easier to read
            parms = False
            ' For example, if entity A has only locked markups and entity B has an Adhoc whose
            ' Locked is "0", only B's dialog opens.
            If EA.Adhocs IsNot Nothing Then
                For Each ADHOC In EA.Adhocs
                    Select Case ADHOC.Type
                        Case EntityAttributes.AttributeTypes.types.Markup, EntityAttributes.AttributeTypes.types.Adhoc
                            ' Only a Locked value equal to "0" after Unquote counts as unlocked,
                            ' and attribute types other than Markup and Adhoc are ignored whatever
                            ' their Locked value.
                            If Unquote(ADHOC.Locked) = "0" Then
                                parms = True
                                Exit For
                            End If
                    End Select
                Next
            End If
            If parms Then
                frmParms = New formSetAllParms(EA)

                Try
                    ' ShowModalDialog blocks until the user closes the dialog, with frmMain as
                    ' owner, so the entities are edited strictly in turn.
                    Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(frmMain, frmParms)
                Finally
                    ' Finally disposes the form even if showing it throws, so no dialog is left
                    ' undisposed between entities.
                    frmParms.Dispose()
                    frmParms = Nothing
                End Try
            End If
        Next
    End Sub

End Module
End Namespace
