' Entities that pass a DXF selection filter are gathered as object ids, either by prompting the
' user or by selecting all without input. The entity-type overloads build one filter: the given
' type, plus xdata registered under ZalroRa or aeccUiQTOEntityPayItemData. The prompted path hands
' that filter to the two-argument overload; GetAllPeltelinEntities runs it through
' Editor.SelectAll. Every method returns Nothing when the selection status is not OK and lets
' exceptions reach the caller.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Namespace EntityManager
Public Class EntityGetter


    Public Overloads Shared Function GetPeltelinEntities(EntityType As String, Optional SingleOnly As Boolean = False) As ObjectId()
        ' Seven entries nest an OR inside an AND, so an entity passes when its type matches and at
        ' least one of the two application names has xdata on it. For example, "LINE" selects only
        ' lines that carry either application's xdata.
        Dim _filterList(6) As TypedValue
        _filterList(0) = New TypedValue(DxfCode.Operator, "<and")
        _filterList(1) = New TypedValue(DxfCode.Start, EntityType)
        _filterList(2) = New TypedValue(DxfCode.Operator, "<or")
        _filterList(3) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa")
        _filterList(4) = New TypedValue(DxfCode.ExtendedDataRegAppName, "aeccUiQTOEntityPayItemData")
        'BORAPP results in root identifier: 2011:LINKED_PAYITEM_REFERENCED_BOREHOLES
        'Metadata results in root identifier: 2011:LINKED_PAYITEM_MD
        _filterList(5) = New TypedValue(DxfCode.Operator, "or>")
        _filterList(6) = New TypedValue(DxfCode.Operator, "and>")


        ' This resolves to the two-argument TypedValue() overload, which supplies the Select
        ' Entity or Select Entities prompt.
        Return GetPeltelinEntities(_filterList, SingleOnly)

    End Function

    ''' <summary>
    ''' General function for selecting entities that are filtered by a given set of filters
    ''' </summary>
    ''' <param name="_filterList"></param>
    ''' <param name="_singleOnly"></param>
    ''' <returns></returns>
    Public Overloads Shared Function GetPeltelinEntities(_filterList As TypedValue(),
                                                     _singleOnly As Boolean,
                                                     _message As String) As ObjectId()
        Try
            Dim selectionOptions As New PromptSelectionOptions
            Dim selFilter As New SelectionFilter(_filterList)
            ' Picks are limited to the current space and unlocked layers, and paper-space
            ' viewports are rejected. SingleOnly ends the prompt after the first pick.
            selectionOptions.AllowDuplicates = False
            selectionOptions.RejectObjectsFromNonCurrentSpace = True
            selectionOptions.RejectObjectsOnLockedLayers = True
            selectionOptions.RejectPaperspaceViewport = True
            selectionOptions.SinglePickInSpace = True
            ' The caller's message appears on a new line of the command line; this is the only
            ' difference from the two-argument overload.
            selectionOptions.MessageForAdding = vbNewLine & _message
            selectionOptions.SingleOnly = _singleOnly

            Dim _result As PromptSelectionResult = AcadUtils.Editor.GetSelection(selectionOptions, selFilter)
            ' Cancelling, or picking nothing that matches, gives a non-OK status, so callers must
            ' expect Nothing.
            If _result.Status = PromptStatus.OK Then
                Return _result.Value.GetObjectIds()
            End If
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace, so exceptions reach the caller
            ' unchanged.
            Throw
        End Try

        Return Nothing
    End Function

    Public Overloads Shared Function GetPeltelinEntities(_filterList As TypedValue(),
                                                     _singleOnly As Boolean) As ObjectId()
        Try
            Dim selectionOptions As New PromptSelectionOptions
            Dim selFilter As New SelectionFilter(_filterList)
            selectionOptions.AllowDuplicates = False
            selectionOptions.RejectObjectsFromNonCurrentSpace = True
            selectionOptions.RejectObjectsOnLockedLayers = True
            selectionOptions.RejectPaperspaceViewport = True
            selectionOptions.SinglePickInSpace = True

            ' The prompt wording is singular or plural to match whether one entity or several may
            ' be picked.
            If _singleOnly Then
                selectionOptions.MessageForAdding = vbLf & "Select Entity: "
            Else
                selectionOptions.MessageForAdding = vbLf & "Select Entities: "
            End If


            selectionOptions.SingleOnly = _singleOnly

            Dim _result As PromptSelectionResult = AcadUtils.Editor.GetSelection(selectionOptions, selFilter)
            If _result.Status = PromptStatus.OK Then
                Return _result.Value.GetObjectIds()
            End If
        Catch ex As Exception
            Throw
        End Try

        Return Nothing
    End Function


    ''' <summary>
    ''' 'Does the same thing as get PeltelinEntities except that it selects ALL entities
    ''' and doesn't ask
    ''' </summary>
    ''' <param name="_filterList"></param>
    ''' <returns></returns>
    Public Shared Function GetAllEntities(_filterList As TypedValue()) As ObjectId()
        Try

            Dim selFilter As New SelectionFilter(_filterList)
            ' SelectAll needs no user input and applies only the filter. None of the
            ' current-space, locked-layer or viewport rejections set in the prompted overloads are
            ' applied here.
            Dim _result As PromptSelectionResult = AcadUtils.Editor.SelectAll(selFilter)
            If _result.Status = PromptStatus.OK Then
                Return _result.Value.GetObjectIds()
            End If
        Catch ex As Exception
            Throw
        End Try

        Return Nothing
    End Function

    Public Shared Function GetAllPeltelinEntities(entityType As String) As ObjectId()
        Try
            ' Same filter as the prompted GetPeltelinEntities(String, Boolean). Keeping the two
            ' identical makes select-all and picking find the same kinds of objects.
            Dim _filterList(6) As TypedValue
            _filterList(0) = New TypedValue(DxfCode.Operator, "<and")
            _filterList(1) = New TypedValue(DxfCode.Start, entityType)
            _filterList(2) = New TypedValue(DxfCode.Operator, "<or")
            _filterList(3) = New TypedValue(DxfCode.ExtendedDataRegAppName, "ZalroRa")
            _filterList(4) = New TypedValue(DxfCode.ExtendedDataRegAppName, "aeccUiQTOEntityPayItemData")
            'BORAPP results in root identifier: 2011:LINKED_PAYITEM_REFERENCED_BOREHOLES
            'Metadata results in root identifier: 2011:LINKED_PAYITEM_MD
            _filterList(5) = New TypedValue(DxfCode.Operator, "or>")
            _filterList(6) = New TypedValue(DxfCode.Operator, "and>")

            Dim selFilter As New SelectionFilter(_filterList)
            Dim _result As PromptSelectionResult = AcadUtils.Editor.SelectAll(selFilter)
            ' If no entity in the drawing matches the filter, the status is not OK and Nothing is
            ' returned.
            If _result.Status = PromptStatus.OK Then
                Return _result.Value.GetObjectIds()
            End If
        Catch ex As Exception
            Throw
        End Try

        Return Nothing
    End Function

End Class
End Namespace
