' Collects ObjectIds of drawing entities through the AutoCAD editor, either by prompting the user
' to pick them or by selecting across the drawing without a prompt. Two entry points build a
' filter that keeps only entities of a given DXF type that carry extended data under either of two
' registered application names. The prompting entry point hands its filter to the two-argument
' overload. Both prompting overloads set the same selection options and differ only in how the
' prompt text is chosen. Every function returns Nothing rather than an empty array when the
' selection does not end with status OK, so callers must check for it.
Imports System.Drawing.Text
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Namespace EntityManagerCore
Public Class EntityGetter
    Public Shared Function GetPeltelinEntities(EntityType As String, Optional SingleOnly As Boolean = False) As ObjectId()

        ' Brackets the type test and the xdata test in an AND, and the two application names in an
        ' OR. With EntityType "LINE", a line with xdata from either application passes, while a
        ' line with no such xdata is dropped. The opening and closing operator entries must stay
        ' paired.
        Dim filterlist(6) As TypedValue
        filterlist(0) = New TypedValue(DxfCode.Operator, "<and")
        filterlist(1) = New TypedValue(DxfCode.Start, EntityType)
        filterlist(2) = New TypedValue(DxfCode.Operator, "<or")
        filterlist(3) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa")
        filterlist(4) = New TypedValue(DxfCode.ExtendedDataRegAppName, "aeccUiQTOEntityPayItemData")
        filterlist(5) = New TypedValue(DxfCode.Operator, "or>")
        filterlist(6) = New TypedValue(DxfCode.Operator, "and>")

        Return GetPeltelinEntities(filterlist, SingleOnly)


    End Function
    Public Shared Function GetPeltelinEntities(_filterList() As TypedValue, _singleOnly As Boolean, _message As String) As ObjectId()
        Try


            Dim psOpts As PromptSelectionOptions = New PromptSelectionOptions()
            Dim filters As SelectionFilter = New SelectionFilter(_filterList)

            ' Restricts picks to unlocked layers in the current space and excludes paper-space
            ' viewports.
            psOpts.AllowDuplicates = False
            psOpts.RejectObjectsFromNonCurrentSpace = True
            psOpts.RejectObjectsOnLockedLayers = True
            psOpts.RejectPaperspaceViewport = True
            psOpts.SinglePickInSpace = True

            ' The leading newline puts the caller's prompt on a fresh command line.
            psOpts.MessageForAdding = vbNewLine & _message

            psOpts.SingleOnly = _singleOnly

            Dim selRes As PromptSelectionResult = AcadUtils.Editor.GetSelection(psOpts, filters)

            ' A cancelled or empty selection gives a non-OK status and falls through to return
            ' Nothing.
            If selRes.Status = PromptStatus.OK Then
                Return selRes.Value.GetObjectIds()
            End If
        Catch ex As Exception
            Throw
        End Try
        Return Nothing
    End Function
    Public Shared Function GetPeltelinEntities(_filterList() As TypedValue, _singleOnly As Boolean) As ObjectId()
        Try


            Dim psOpts As PromptSelectionOptions = New PromptSelectionOptions()
            Dim filters As SelectionFilter = New SelectionFilter(_filterList)

            psOpts.AllowDuplicates = False
            psOpts.RejectObjectsFromNonCurrentSpace = True
            psOpts.RejectObjectsOnLockedLayers = True
            psOpts.RejectPaperspaceViewport = True
            psOpts.SinglePickInSpace = True
            ' Only the prompt's wording depends on single-pick mode; SingleOnly itself is set just
            ' below.
            If _singleOnly Then
                psOpts.MessageForAdding = vbLf & "Select Entity: "
            Else

                psOpts.MessageForAdding = vbLf & "Select Entities: "
            End If

            psOpts.SingleOnly = _singleOnly

            Dim selRes As PromptSelectionResult = AcadUtils.Editor.GetSelection(psOpts, filters)

            If selRes.Status = PromptStatus.OK Then
                Return selRes.Value.GetObjectIds()
            End If
        Catch ex As Exception
            Throw
        End Try
        Return Nothing
    End Function
    Public Shared Function GetAllEntities(_filterList() As TypedValue) As ObjectId()
        Try


            Dim filters As SelectionFilter = New SelectionFilter(_filterList)
            ' SelectAll runs without user interaction and without the rejection options that the
            ' prompting overloads set.
            Dim selRes = AcadUtils.Editor.SelectAll(filters)
            If selRes.Status = PromptStatus.OK Then
                Return selRes.Value.GetObjectIds()
            End If
        Catch ex As Exception
            Throw
        End Try
        Return Nothing

    End Function
    Public Shared Function GetAllPeltelinEntities(entityType As String) As ObjectId()
        Try


            ' Same filter as the single-pick entry point, so selecting all and prompting match the
            ' same entities.
            Dim filterlist(6) As TypedValue
            filterlist(0) = New TypedValue(DxfCode.Operator, "<and")
            filterlist(1) = New TypedValue(DxfCode.Start, entityType)
            filterlist(2) = New TypedValue(DxfCode.Operator, "<or")
            filterlist(3) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa")
            filterlist(4) = New TypedValue(DxfCode.ExtendedDataRegAppName, "aeccUiQTOEntityPayItemData")
            filterlist(5) = New TypedValue(DxfCode.Operator, "or>")
            filterlist(6) = New TypedValue(DxfCode.Operator, "and>")

            Dim filters As SelectionFilter = New SelectionFilter(filterlist)
            Dim selRes = AcadUtils.Editor.SelectAll(filters)
            If selRes.Status = PromptStatus.OK Then
                Return selRes.Value.GetObjectIds()
            End If
        Catch ex As Exception
            Throw
        End Try
        Return Nothing
    End Function
End Class


End Namespace
