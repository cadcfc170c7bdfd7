' Drives a WPF panel that draws chevron pavement markings at a diverge or merge in the active
' AutoCAD drawing. Button handlers gather the inputs one at a time: two side curves, a
' diverge/merge point and a breakline point. Each is stored on one shared
' DrawPavementMarkingChevrons instance, while the combo boxes supply the pay item, the alignment
' name and the side pick mode. While the user picks in the drawing, the hosting window is hidden,
' and a Finally block shows it again. The draw handler checks that every input is present and each
' number is in range before it calls DrawChevrons. CleanUpDoc runs after drawing, on clearing and
' when the control unloads.
Imports System.ComponentModel
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TalvoVioCore

Public Class DivergeControl

    ''' <summary>
    ''' Set through Window.GetWindow when the control loads, so the pick handlers, which hide and
    ''' reshow it, rely on Loaded having run first.
    ''' </summary>
    Private parentWindow As Window = Nothing
    Private ent As Entity = Nothing
    ''' <summary>
    ''' Holds every input gathered so far; the clear, pick and draw handlers all read and write this
    ''' one instance, so sides and points persist between button clicks until cleared.
    ''' </summary>
    Private chevrons As DrawPavementMarkingChevrons = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' No pavement marking is assigned here, unlike the pay-item constructor.
        chevrons = New DrawPavementMarkingChevrons()

    End Sub


    ''' <summary>
    ''' Opens the panel with a chosen pay item: it is recorded in the chevron history, selected in
    ''' the dropdown and stored on chevrons together with its XData.
    ''' </summary>
    Public Sub New(ByVal pi As PayItemDataBase.Payitem)
        MyBase.New()
        InitializeComponent()

        ' add selected pavement marking type to settings history
        Dim pm As New PavementMarking(pi)
        AddPavementMarkingHistory(AppSettings.HistoryType.chevron, pm)
        ' Runs before chevrons exists; Loaded repeats the same update once the marking is stored.
        UpdateChevronStripingDropdown(pm)
        chevrons = New DrawPavementMarkingChevrons()
        chevrons.PavementMarking = pm
        chevrons.XData = pm.PavementPayItem.ResultBuffer
    End Sub

    Private Sub DivergeControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Window.GetWindow only finds the host once the control is in a visual tree, which is why
        ' this lookup happens here and not in a constructor.
        parentWindow = Window.GetWindow(Me)
        ' When a marking is already set, the dropdown is reloaded and that marking reselected;
        ' otherwise the list is only loaded.
        If chevrons IsNot Nothing AndAlso chevrons.PavementMarking IsNot Nothing Then
            UpdateChevronStripingDropdown(chevrons.PavementMarking)
        Else
            LoadChevronStripingDropdown()
        End If
        LoadAlignmentNamesDropdown()
    End Sub


    Private Sub DivergeControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' Runs the same clean-up as after drawing whenever the control leaves the visual tree.
        CleanUpDoc()
    End Sub

    ''' <summary>
    ''' The side entities, the labels and the points stored on chevrons are reset.
    ''' </summary>
    Public Sub DivergeControl_Clear()
        ' Multiple-mode picks highlight each source entity, so those sets are unhighlighted inside
        ' a locked document and a transaction before the merged side curves are released.
        If (chevrons IsNot Nothing) Then
            'Unhighlight any entities picked in multiple mode
            Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            If doc IsNot Nothing Then
                Using doc.LockDocument
                    Using tran As Transaction = doc.Database.TransactionManager.StartTransaction
                        Utilities.UnhighlightSelectionSet(tran, chevrons.Side1SelectionSet)
                        Utilities.UnhighlightSelectionSet(tran, chevrons.Side2SelectionSet)
                        tran.Commit()
                    End Using
                End Using
            End If
            ' The curve is unhighlighted before it is disposed, and the field is set to Nothing so
            ' the draw handler reports this side as not selected.
            If chevrons.Side1 IsNot Nothing Then
                chevrons.Side1.Unhighlight()
                chevrons.Side1.Dispose()
                chevrons.Side1 = Nothing
            End If

            If chevrons.Side2 IsNot Nothing Then
                chevrons.Side2.Unhighlight()
                chevrons.Side2.Dispose()
                chevrons.Side2 = Nothing
            End If

            LabelDivergePoint.Content = ""
            LabelBreakLinePoint.Content = ""
            ' Point3d is a structure, so Nothing here is its default value, the origin; the draw
            ' handler compares against that same value to detect an unpicked point.
            chevrons.DivergeMergePoint = Nothing
            chevrons.BreakingLinePoint = Nothing
        End If

        CleanUpDoc()
        ' Forces a redraw so removed highlighting disappears from the drawing at once.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.UpdateScreen()
    End Sub

    Private Sub ButtonSelectPayItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectPayItem.Click
        Dim payitemWindow As New PayItemDatabaseWindow
        ' When DontShow is set the dialog is never displayed and the current marking stays as it
        ' was.
        If Not payitemWindow.DontShow Then
            payitemWindow.ShowDialog()

            ' DialogResult is a nullable Boolean; only True accepts the pick, while False or
            ' Nothing leaves the current marking unchanged.
            If payitemWindow.DialogResult Then
                Dim pm As New PavementMarking(payitemWindow.SelectedPayItem2)
                AddPavementMarkingHistory(AppSettings.HistoryType.chevron, pm)
                UpdateChevronStripingDropdown(pm)
                chevrons.PavementMarking = pm
                chevrons.XData = pm.PavementPayItem.ResultBuffer
            End If
        End If
    End Sub


    ''' <summary>
    ''' One handler serves both pick buttons: a button name containing side1 in any case picks Side
    ''' 1, and every other button picks Side 2. A failure or cancellation shows a message box.
    ''' </summary>
    Private Sub PickSide_Click(ByVal sender As Object, e As RoutedEventArgs) Handles ButtonPickSide1.Click, ButtonPickSide2.Click
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            ' The window is hidden so the user can pick in the drawing; Finally shows it again
            ' even when a pick fails.
            parentWindow.Hide()

            Dim Btn As Button = TryCast(sender, Button)

            If Btn IsNot Nothing Then
                If Btn.Name.ToLower.Contains("side1") Then


                    ' remove from clean doc memory
                    If chevrons.Side1 IsNot Nothing Then
                        ' Re-picking Side 1 first releases the previous curve, so only the newest
                        ' pick is kept and highlighted.
                        CleanUpDoc(chevrons.Side1.Id)
                        chevrons.Side1.Unhighlight()
                        chevrons.Side1.Dispose()
                        chevrons.Side1 = Nothing
                    End If

                    ' The document is locked for the transaction because this runs from a window
                    ' event rather than inside an AutoCAD command.
                    Using doc.LockDocument
                        Using tran As Transaction = db.TransactionManager.StartTransaction
                            ' Entities highlighted by an earlier multiple-mode pick for this side
                            ' are unhighlighted before the new pick.
                            Utilities.UnhighlightSelectionSet(tran, chevrons.Side1SelectionSet)

                            ' The mode comes from the side combo box: an item whose text contains
                            ' single prompts for one entity, and any other item asks for a
                            ' selection set.
                            If ComboBoxSide1.SelectedItem.Content.ToLower.Contains("single") Then

                                Dim message As String = "Select Side 1"
                                Dim selectedEntity As SelectedEntity = TalvoVioCore.PromptForEntityEndingEventHandler.GetEntity(doc, tran, message)

                                ' CType gives Nothing for a Nothing selection, which skips the
                                ' assignment below, but throws InvalidCastException when the
                                ' picked object is not a Curve, which lands in the Catch message
                                ' box.
                                Dim selectedPline As Curve = CType(selectedEntity.SelectedObject, Curve)

                                If selectedPline IsNot Nothing Then
                                    ' When the prompt result flags Remove, the curve's id is added
                                    ' to ExternalCollection.
                                    If selectedEntity.Remove Then
                                        ExternalCollection.Add(selectedPline.Id)
                                    End If
                                    chevrons.Side1 = selectedPline
                                    ed.WriteMessage(vbCrLf & "Selected " & selectedEntity.Message & vbCrLf)
                                End If
                                If chevrons.Side1 IsNot Nothing Then chevrons.Side1.Highlight()
                            Else
                                ' In multiple mode the selected entities are joined into one
                                ' polyline that becomes Side 1, and each source entity is
                                ' highlighted to show what was picked.
                                chevrons.Side1SelectionSet = chevrons.GetEntitySelectionSet(tran, ed, "Select Side 1")
                                chevrons.Side1 = Pline.CreatePolylineFromSelectionSet(chevrons.Side1SelectionSet)
                                For Each itm As SelectedObject In chevrons.Side1SelectionSet
                                    If Not IsDBNull(itm) Then
                                        Dim ent As Entity = tran.GetObject(itm.ObjectId, OpenMode.ForRead)
                                        If Not IsDBNull(ent) Then
                                            ent.Highlight()
                                        End If
                                    End If
                                Next
                            End If
                            tran.Commit()
                        End Using
                    End Using
                Else
                    ' remove from clean doc memory
                    If chevrons.Side2 IsNot Nothing Then
                        ' Side 2 follows the same steps as Side 1, using ComboBoxSide2 and
                        ' Side2SelectionSet.
                        CleanUpDoc(chevrons.Side2.Id)
                        chevrons.Side2.Unhighlight()
                        chevrons.Side2.Dispose()
                        chevrons.Side2 = Nothing
                    End If

                    Using doc.LockDocument
                        Using tran As Transaction = db.TransactionManager.StartTransaction
                            Utilities.UnhighlightSelectionSet(tran, chevrons.Side2SelectionSet)
                            If ComboBoxSide2.SelectedItem.Content.ToLower.Contains("single") Then
                                Dim message As String = "Select Side 2"
                                Dim selectedEntity As SelectedEntity = TalvoVioCore.PromptForEntityEndingEventHandler.GetEntity(doc, tran, message)

                                Dim selectedPline As Curve = CType(selectedEntity.SelectedObject, Curve)

                                If selectedPline IsNot Nothing Then
                                    If selectedEntity.Remove Then
                                        ExternalCollection.Add(selectedPline.Id)
                                    End If
                                    chevrons.Side2 = selectedPline
                                    ed.WriteMessage(vbCrLf & "Selected " & selectedEntity.Message & vbCrLf)
                                End If
                                If chevrons.Side2 IsNot Nothing Then chevrons.Side2.Highlight()
                            Else
                                chevrons.Side2SelectionSet = chevrons.GetEntitySelectionSet(tran, ed, "Select Side 2")
                                chevrons.Side2 = Pline.CreatePolylineFromSelectionSet(chevrons.Side2SelectionSet)
                                For Each itm As SelectedObject In chevrons.Side2SelectionSet
                                    If Not IsDBNull(itm) Then
                                        Dim ent As Entity = tran.GetObject(itm.ObjectId, OpenMode.ForRead)
                                        If Not IsDBNull(ent) Then
                                            ent.Highlight()
                                        End If
                                    End If
                                Next
                            End If
                            tran.Commit()
                        End Using
                    End Using
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("Could not select side. " & ex.Message,
                                  "Error", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        Finally
            parentWindow.Show()
        End Try
    End Sub


    ''' <summary>
    ''' Stores the clicked point as the diverge/merge point and shows it with two decimals, so
    ''' (1234.5678, 10) appears as (1234.57, 10.00). Cancelling makes GetPoint throw, the empty
    ''' Catch swallows it, and the earlier point and label stay unchanged.
    ''' </summary>
    Private Sub ButtonPickDivergePoint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickDivergePoint.Click
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            parentWindow.Hide()
            Using tran As Transaction = db.TransactionManager.StartTransaction
                chevrons.DivergeMergePoint = GetPoint(tran, ed, "Select merge/diverge point of the chevrons")

                LabelDivergePoint.Content = "(" & chevrons.DivergeMergePoint.X.ToString("0.00") & ", " & chevrons.DivergeMergePoint.Y.ToString("0.00") & ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Works like the diverge point handler, but for the breakline point and its label.
    ''' </summary>
    Private Sub ButtonPickBreakingLinePoint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickBreakingLinePoint.Click
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try

            parentWindow.Hide()
            Using trann As Transaction = db.TransactionManager.StartTransaction
                chevrons.BreakingLinePoint = GetPoint(trann, ed, "Select the break line point of the chevrons")

                LabelBreakLinePoint.Content = "(" & chevrons.BreakingLinePoint.X.ToString("0.00") & ", " & chevrons.BreakingLinePoint.Y.ToString("0.00") & ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try
    End Sub


    ''' <summary>
    ''' Validates inputs in a fixed order (pay item, sides, points, distance, tolerance) and stops
    ''' at the first problem with a message box, so DrawChevrons is only reached with all of them
    ''' set. Finally runs CleanUpDoc even after an early Return or an exception.
    ''' </summary>
    Private Sub ButtonDrawChevrons_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDrawChevrons.Click

        Try
            ' The marking is taken from the dropdown at draw time, so a stripe chosen there
            ' overrides the one set by the constructor or the pay item dialog.
            chevrons.PavementMarking = CType(ComboBoxChevronStripe.SelectedValue, PavementMarking)
            If chevrons.PavementMarking Is Nothing Then
                MessageBox.Show("No payitem selected.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If

            ' With no alignment selected this is Nothing, and ToLower then throws
            ' NullReferenceException, which ends in the error message box.
            Dim alignment As String = CType(ComboBoxAlign.SelectedValue, String)

            ' An alignment named none, in any letter case, is stored as an empty name.
            If alignment.ToLower <> "none" Then
                chevrons.PavementMarking.PavementPayItem.Attributes.AlignmentName = alignment
            Else
                chevrons.PavementMarking.PavementPayItem.Attributes.AlignmentName = ""
            End If
            ' XData is read from the pay item only after the alignment name has been written to
            ' its attributes.
            chevrons.XData = chevrons.PavementMarking.PavementPayItem.ResultBuffer

            If chevrons.Side1 Is Nothing Then
                MessageBox.Show("Side 1 not selected.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            ElseIf chevrons.Side2 Is Nothing Then
                MessageBox.Show("Side 2 not selected.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            ElseIf chevrons.DivergeMergePoint = Nothing Then
                MessageBox.Show("Diverge/Merge point not selected.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            ElseIf chevrons.BreakingLinePoint = Nothing Then
                MessageBox.Show("Breakline point not selected.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If

            ' IsChecked is a nullable Boolean, so both unchecked and Nothing select Merge.
            If RadioButtonDiverge.IsChecked Then
                chevrons.Type = DrawPavementMarkingChevrons.ChevronType.Diverge
            Else
                chevrons.type = DrawPavementMarkingChevrons.ChevronType.Merge
            End If

            Dim inputText As String

            inputText = TextBoxDistanceBetweenChevrons.Text
            If Not IsNumeric(inputText) Then
                MessageBox.Show("Distance between chevrons must be a positive number.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If
            ' The string is compared with a number through late-bound conversion to Double, so 0
            ' or -5 is rejected and 2.5 is accepted.
            If inputText <= 0 Then
                MessageBox.Show("Distance between chevrons must be a positive number.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If
            ' IsNumeric above has already confirmed that this text converts with CDbl.
            chevrons.DistanceBetweenChevrons = CDbl(TextBoxDistanceBetweenChevrons.Text)
            inputText = TextBoxTolerance.Text
            If Not IsNumeric(inputText) Then
                MessageBox.Show("Tolerance must be a positive number.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If
            ' A tolerance of zero is accepted.
            If inputText < 0 Then
                MessageBox.Show("Tolerance must be a positive number.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If
            ' For example, 0 and 0.25 pass the checks above, while -0.1 is rejected.
            chevrons.Tolerance = CDbl(TextBoxTolerance.Text)

            If chevrons.DivergeMergePoint = Nothing Then
                MessageBox.Show("No diverge/merge point selected.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If

            If chevrons.BreakingLinePoint = Nothing Then
                MessageBox.Show("No breakline/gore point selected.",
                                  "Incorrect Value", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If

            ' Uses every value stored on chevrons above: sides, points, type, spacing, tolerance,
            ' marking and XData.
            chevrons.DrawChevrons()

        Catch ex As Exception
            MessageBox.Show("Error drawing chevrons. " & ex.Message,
                                  "Error", Windows.MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
        Finally
            CleanUpDoc()
        End Try
    End Sub

    ''' <summary>
    ''' Prompts on a fresh command line and returns the picked point. Any status other than OK, such
    ''' as Escape, throws OperationCanceledException, so callers abandon the pick without storing a
    ''' value.
    ''' </summary>
    Private Function GetPoint(civilTran As Transaction, civilEd As Editor, message As String) As Point3d
        Dim pOpts As PromptPointOptions = New PromptPointOptions(vbCrLf & message)

        Dim pRes As PromptPointResult = civilEd.GetPoint(pOpts)
        If pRes.Status <> PromptStatus.OK Then Throw New System.OperationCanceledException()

        Return pRes.Value

    End Function
#Region "Align"

    Private Sub LoadChevronStripingDropdown()
        Try
            ' ItemsSource is cleared first because WPF does not allow Items.Clear while a source
            ' is bound.
            ComboBoxChevronStripe.ItemsSource = Nothing
            ComboBoxChevronStripe.Items.Clear()
            ' The list is bound to the saved chevron pay-item history, and each entry is shown by
            ' its PayitemDisplay property.
            ComboBoxChevronStripe.ItemsSource = settings.ChevronPayItemHistory
            ComboBoxChevronStripe.DisplayMemberPath = "PayitemDisplay"
        Catch ex As Exception
            MessageBox.Show("Could not load striping", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Also handles the refresh button, so the alignment list can be rebuilt on demand.
    ''' </summary>
    Private Sub LoadAlignmentNamesDropdown() Handles ButtonRefreshAlign.Click
        Try
            Dim item As Object = ComboBoxAlign.SelectedItem 'store selection

            ComboBoxAlign.ItemsSource = Nothing 'unbind source
            ComboBoxAlign.Items.Clear() 'clear manually added items

            ComboBoxAlign.ItemsSource = Utilities.GetListOfAlignmentNames()

            ' Contains compares with Equals, so a previously chosen name survives a reload when
            ' the new list still holds an equal value; otherwise the first entry is selected.
            If ComboBoxAlign.Items.Contains(item) Then
                ComboBoxAlign.SelectedItem = item
            Else
                ComboBoxAlign.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show("Could not load alignment names", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the stripe list from history, then selects the entry equal to selectedPM by
    ''' PavementMarking.Equals. If several match, the last one wins, and if none match the loop
    ''' selects nothing.
    ''' </summary>
    Private Sub UpdateChevronStripingDropdown(ByVal selectedPM As PavementMarking)
        LoadChevronStripingDropdown()

        For Each d As PavementMarking In ComboBoxChevronStripe.Items
            If d.Equals(selectedPM) Then
                ComboBoxChevronStripe.SelectedValue = d
            End If
        Next
    End Sub

#End Region
End Class
