' Lets the user choose a chevron pay item, two side curves, a diverge/merge point and a break-line
' point in the AutoCAD drawing, then draws chevrons from them. Every pick is stored in one
' DrawPavementMarkingChevrons object. The pick handlers fill it, and the draw handler reads the
' remaining settings from the form, validates the lot and calls DrawChevrons. Each pick hides the
' hosting window, prompts in the editor inside a transaction and shows the window again in
' Finally. The pay-item dropdown is rebuilt from the chevron history in the settings, and the
' alignment dropdown from the drawing's alignment names. Unloading, clearing and drawing each end
' with MarkingToolWindow.CleanUpDoc.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TalvoVio
Imports TalvoVio.CivilEntityMethods
Imports PayItemDataBase
Imports System.Windows
Imports System.Windows.Controls

Public Class DivergeControl

    ''' <summary>
    ''' Set in the Loaded handler, and the pick handlers hide and show it, so picking requires the
    ''' control to be loaded inside a window.
    ''' </summary>
    Private parentWindow As Window = Nothing
    Private ent As Entity = Nothing

    'stores all the the relavent objects for the user control.
    Private chevrons As DrawPavementMarkingChevrons = Nothing

    ''' <summary>
    ''' Leaves PavementMarking unset, so the Loaded handler fills the stripe dropdown from history
    ''' without selecting anything.
    ''' </summary>
    Public Sub New()

        '  This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        chevrons = New DrawPavementMarkingChevrons
    End Sub

    ''' <summary>
    ''' The marking is added to the chevron history before the dropdown is refreshed, so the new
    ''' marking is among the reloaded items and can be selected.
    ''' </summary>
    Public Sub New(pi As Payitem)

        '  This call is required by the designer.
        InitializeComponent()

        Dim pm = New PavementMarking(pi)
        MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.chevron, pm)
        UpdateChevronStripingDropdown(pm)
        chevrons = New DrawPavementMarkingChevrons
        chevrons.PavementMarking = pm
        ' XData is built here from the pay item, and the draw handler rebuilds it after setting
        ' the alignment name.
        chevrons.XData = pm.PavementPayItem.ResultBuffer()

    End Sub

    ''' <summary>
    ''' The window is only known once the control sits in a visual tree, so it is captured here
    ''' rather than in the constructors.
    ''' </summary>
    Private Sub DivergeControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        parentWindow = Window.GetWindow(Me)
        If chevrons.PavementMarking IsNot Nothing Then
            UpdateChevronStripingDropdown(chevrons.PavementMarking)
        Else
            LoadChevronStripingDropdown()
        End If
        LoadAlignmentNamesDropdown()
    End Sub
    Private Sub DivergeControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' Document cleanup is tied to the control leaving the tree, so closing or swapping the
        ' panel releases what the picks left behind.
        MarkingToolWindow.CleanUpDoc()
    End Sub


    ''' <summary>
    ''' Side 1, Side 2, the two picked points and their labels are reset here.
    ''' </summary>
    Sub DivergeControl_Clear()
        ' The selection sets are unhighlighted before the side curves are disposed and reset. The
        ' side curves are then set to Nothing, so the draw handler reports them as not selected.
        If chevrons IsNot Nothing Then
            'Unhighlight any entities picked in multiple mode
            Dim cDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            If cDoc IsNot Nothing Then
                ' The document is locked because this runs from the modeless panel rather than
                ' from a command.
                Using cDoc.LockDocument
                    Using cTran As Transaction = cDoc.Database.TransactionManager.StartTransaction
                        UnhighlightSelectionSet(cTran, chevrons.Side1SelectionSet)
                        UnhighlightSelectionSet(cTran, chevrons.Side2SelectionSet)
                        cTran.Commit()
                    End Using
                End Using
            End If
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
            ' Assigning Nothing to a Point3d stores its default value, the origin, and this is the
            ' value the draw handler treats as "not selected".
            chevrons.DivergeMergePoint = Nothing
            LabelDivergePoint.Content = ""

            chevrons.BreakingLinePoint = Nothing
            LabelBreakLinePoint.Content = ""
        End If

        MarkingToolWindow.CleanUpDoc()
        ' Forces a redraw so the removed highlights disappear at once.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.UpdateScreen()
    End Sub

    Private Sub ButtonSelectPayItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectPayItem.Click
        Dim pp = New PayItemDatabaseWindow
        ' When DontShow is set the dialog is never shown and the current pay item stays as it was.
        If Not pp.DontShow Then
            pp.ShowDialog()
            ' DialogResult is a nullable Boolean, so only an accepted dialog counts; a cancelled
            ' or closed dialog changes nothing.
            If pp.DialogResult = True Then
                Dim pm = New PavementMarking(pp.SelectedPayItem2)
                MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.chevron, pm)
                UpdateChevronStripingDropdown(pm)
                chevrons.PavementMarking = pm
                chevrons.XData = pm.PavementPayItem.ResultBuffer()
            End If
        End If


    End Sub


    ''' <summary>
    ''' Both side buttons share this handler. A button whose name contains "side1" in any case takes
    ''' the Side 1 branch; for example "ButtonPickSide1" lowers to "buttonpickside1" and matches.
    ''' Any other sender falls through to the Side 2 branch.
    ''' </summary>
    Private Sub PickSide_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickSide1.Click, ButtonPickSide2.Click
        Dim cDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim cDB As Database = cDoc.Database
        Dim cEd As Editor = cDoc.Editor

        Try
            ' The panel is hidden so the user can click in the drawing. Finally shows it again on
            ' success, cancel or error, and exceptions from the pick are reported in a message
            ' box.
            parentWindow.Hide()
            Dim clickedButton As Button = TryCast(sender, Button)
            If clickedButton IsNot Nothing Then
                If clickedButton.Name.ToLower.Contains("side1") Then

                    ' The previous side is released before prompting, so a cancelled or failed
                    ' pick leaves Side1 as Nothing rather than the old curve.
                    If chevrons.Side1 IsNot Nothing Then
                        MarkingToolWindow.CleanUpDoc(chevrons.Side1.Id)
                        chevrons.Side1.Unhighlight()
                        chevrons.Side1.Dispose()
                        chevrons.Side1 = Nothing
                    End If

                    Using cDoc.LockDocument
                        Using cTran As Transaction = cDB.TransactionManager.StartTransaction
                            UnhighlightSelectionSet(cTran, chevrons.Side1SelectionSet)
                            ' The mode comes from the text of the selected combo item. Text
                            ' containing "single" prompts for one entity, and anything else builds
                            ' a polyline from a selection set.
                            If ComboBoxSide1.SelectedItem.Content.ToLower.Contains("single") Then
                                'select an entity (usuallya  polyline)
                                Dim str As String = "Select Side 1"
                                ' When the result's Remove flag is set, the picked id is added to
                                ' MarkingToolWindow.ExternalCollection.
                                Dim selected = PromptForEntityEndingEventHandler.GetEntity(cDoc, cTran, str)
                                ' A picked object that is not a Curve makes this cast throw, and
                                ' the Catch below reports it in a message box.
                                Dim side As Curve = CType(selected.SelectedObject, Curve)
                                If side IsNot Nothing Then
                                    If selected.Remove Then
                                        MarkingToolWindow.ExternalCollection.Add(side.Id)
                                    End If
                                    chevrons.Side1 = side
                                    cEd.WriteMessage(vbNewLine & "Selected " & selected.Message & vbNewLine)


                                End If
                                If chevrons.Side1 IsNot Nothing Then
                                    chevrons.Side1.Highlight()
                                End If
                            Else
                                'select a group of entities
                                'Select side of Chevrons

                                chevrons.Side1SelectionSet = chevrons.GetEntitySelectionSet(cTran, cEd, "Select Side 1")


                                ' In group mode Side1 is a polyline built from the set, and the
                                ' set itself is kept so its members can be unhighlighted on the
                                ' next pick or clear.
                                chevrons.Side1 = Pline.CreatePolylineFromSelectionSet(chevrons.Side1SelectionSet)

                                ' The members are highlighted one by one, because the side
                                ' polyline is built from them rather than taken from the drawing.
                                For Each selObj As SelectedObject In chevrons.Side1SelectionSet
                                    If Not IsDBNull(selObj) Then
                                        Dim ent1 As Entity = cTran.GetObject(selObj.ObjectId, OpenMode.ForRead)
                                        If Not IsDBNull(ent1) Then
                                            ent1.Highlight()
                                        End If
                                    End If
                                Next
                            End If

                            ' The transaction only reads, so committing closes it without changing
                            ' the drawing; the highlights are display-only.
                            cTran.Commit()
                        End Using
                    End Using
                    ' Leaves before the Side 2 code. Finally still runs, so the window reappears.
                    Exit Sub
                End If
                ' Mirrors the Side 1 branch, using ComboBoxSide2, Side2 and Side2SelectionSet.
                If chevrons.Side2 IsNot Nothing Then
                    MarkingToolWindow.CleanUpDoc(chevrons.Side2.Id)
                    chevrons.Side2.Unhighlight()
                    chevrons.Side2.Dispose()
                    chevrons.Side2 = Nothing

                End If
                Using cDoc.LockDocument
                    Using cTran As Transaction = cDB.TransactionManager.StartTransaction
                        UnhighlightSelectionSet(cTran, chevrons.Side2SelectionSet)
                        If ComboBoxSide2.SelectedItem.Content.ToLower.Contains("single") Then
                            'select an entity (usuallya  polyline)
                            Dim str As String = "Select Side 2"
                            Dim selected = PromptForEntityEndingEventHandler.GetEntity(cDoc, cTran, str)
                            Dim side As Curve = CType(selected.SelectedObject, Curve)
                            If side IsNot Nothing Then
                                If selected.Remove Then
                                    MarkingToolWindow.ExternalCollection.Add(side.Id)
                                End If
                                chevrons.Side2 = side
                                cEd.WriteMessage(vbNewLine & "Selected " & selected.Message & vbNewLine)


                            End If
                            If chevrons.Side2 IsNot Nothing Then
                                chevrons.Side2.Highlight()
                            End If
                        Else
                            'select a group of entities
                            'Select side of Chevrons

                            chevrons.Side2SelectionSet = chevrons.GetEntitySelectionSet(cTran, cEd, "Select Side 2")


                            chevrons.Side2 = Pline.CreatePolylineFromSelectionSet(chevrons.Side2SelectionSet)

                            For Each selObj As SelectedObject In chevrons.Side2SelectionSet
                                If Not IsDBNull(selObj) Then
                                    Dim ent1 As Entity = cTran.GetObject(selObj.ObjectId, OpenMode.ForRead)
                                    If Not IsDBNull(ent1) Then
                                        ent1.Highlight()
                                    End If
                                End If
                            Next
                        End If

                        cTran.Commit()
                    End Using
                End Using
            End If
        Catch ex As Exception
            MessageBox.Show("Could not select side. " & ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            parentWindow.Show()

        End Try

    End Sub

    ''' <summary>
    ''' Accepts a Nothing set for when no group pick has been made, and skips erased ids so that
    ''' GetObject is not asked to open them.
    ''' </summary>
    Private Sub UnhighlightSelectionSet(cTran As Transaction, selSet As SelectionSet)
        If selSet Is Nothing Then Exit Sub
        For Each selObj As SelectedObject In selSet
            If selObj IsNot Nothing AndAlso Not selObj.ObjectId.IsErased Then
                Dim ent1 As Entity = cTran.GetObject(selObj.ObjectId, OpenMode.ForRead)
                If ent1 IsNot Nothing Then ent1.Unhighlight()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only a point is read here, so unlike the side picks no document lock is taken. Any exception
    ''' is caught and ignored.
    ''' </summary>
    Private Sub ButtonPickDivergePoint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickDivergePoint.Click
        Dim cDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim cDB As Database = cDoc.Database
        Dim cEd As Editor = cDoc.Editor

        Try
            parentWindow.Hide()
            Using cTran As Transaction = cDB.TransactionManager.StartTransaction

                chevrons.DivergeMergePoint = GetPoint(cTran, cEd, "Select merge/diverge point of the chevrons")
                ' The label shows two decimals; a pick at (1234.5678, 10) is shown as "(1234.57,
                ' 10.00)".
                LabelDivergePoint.Content = "(" & chevrons.DivergeMergePoint.X.ToString("0.00") & ", " & chevrons.DivergeMergePoint.Y.ToString("0.00") & ")"


            End Using

        Catch ex As Exception

        Finally
            parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the diverge-point pick, storing BreakingLinePoint and filling its own label.
    ''' </summary>
    Private Sub ButtonPickBreakingLinePoint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickBreakingLinePoint.Click
        Dim cDoc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim cDB As Database = cDoc.Database
        Dim cEd As Editor = cDoc.Editor

        Try
            parentWindow.Hide()
            Using cTran As Transaction = cDB.TransactionManager.StartTransaction

                chevrons.BreakingLinePoint = GetPoint(cTran, cEd, "Select the break line point of the chevrons")
                LabelBreakLinePoint.Content = "(" & chevrons.BreakingLinePoint.X.ToString("0.00") & ", " & chevrons.BreakingLinePoint.Y.ToString("0.00") & ")"


            End Using
        Catch ex As Exception

        Finally
            parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' The pay item, alignment name and XData are set before the checks, so they are applied even
    ''' when a later check stops the draw.
    ''' </summary>
    Private Sub ButtonDrawChevrons_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDrawChevrons.Click

        Try
            ' With no SelectedValuePath, SelectedValue is the selected PavementMarking itself, and
            ' it is Nothing when nothing is selected.
            chevrons.PavementMarking = ComboBoxChevronStripe.SelectedValue

            If chevrons.PavementMarking Is Nothing Then
                MessageBox.Show("No payitem selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            Dim align As String = CType(ComboBoxAlign.SelectedValue, String)
            ' "None" in any letter case clears the alignment name, and any other entry is stored
            ' as given.
            If align.ToLower <> "none" Then
                chevrons.PavementMarking.PavementPayItem.Attributes.AlignmentName = align
            Else
                chevrons.PavementMarking.PavementPayItem.Attributes.AlignmentName = ""
            End If
            ' Rebuilt after the alignment name is set, so the XData carries the current name.
            chevrons.XData = chevrons.PavementMarking.PavementPayItem.ResultBuffer()

            If chevrons.Side1 Is Nothing Then
                MessageBox.Show("Side 1 not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
            If chevrons.Side2 Is Nothing Then
                MessageBox.Show("Side 2 not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            ' Compares against the default Point3d, which is what an unpicked or cleared point
            ' holds.
            If chevrons.DivergeMergePoint = Nothing Then
                MessageBox.Show("Diverge/Merge point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            If chevrons.BreakingLinePoint = Nothing Then
                MessageBox.Show("Breakline point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            ' IsChecked is nullable, so both False and an indeterminate state select Merge.
            If RadioButtonDiverge.IsChecked Then
                chevrons.Type = DrawPavementMarkingChevrons.ChevronType.Diverge
            Else
                chevrons.Type = DrawPavementMarkingChevrons.ChevronType.Merge
            End If

            ' IsNumeric accepts the text, and the string is then converted implicitly for the
            ' compare. "0" and "-2" are rejected, and "abc" is rejected before the compare
            ' runs.
            Dim temp As String = TextBoxDistanceBetweenChevrons.Text
            If Not IsNumeric(temp) Then
                MessageBox.Show("Distance between chevrons must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            Else
                If temp <= 0 Then
                    MessageBox.Show("Distance between chevrons must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
            End If
            ' The text is converted implicitly to the property's type. For example, "12.5" passes
            ' both checks and is stored as 12.5.
            chevrons.DistanceBetweenChevrons = TextBoxDistanceBetweenChevrons.Text

            temp = TextBoxTolerance.Text
            If Not IsNumeric(temp) Then
                MessageBox.Show("Tolerance must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            Else
                ' Unlike the distance check, zero passes here: "0" is accepted and "-0.1" is
                ' rejected.
                If temp < 0 Then
                    MessageBox.Show("Tolerance must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Sub
                End If
            End If
            chevrons.Tolerance = TextBoxTolerance.Text


            'chevrons setting should all be set now
            'Check to make sure there is no erros
            If chevrons.DivergeMergePoint = Nothing Then
                MessageBox.Show("No diverge/merge point selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            If chevrons.BreakingLinePoint = Nothing Then
                MessageBox.Show("No breakline/gore point selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            ' Runs only after every check has passed, using the sides, points, type, spacing,
            ' tolerance, pay item and XData stored on the chevrons object.
            chevrons.DrawChevrons()
        Catch ex As Exception
            MessageBox.Show("Error drawing chevrons. " & ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Runs on every path, including each early Exit Sub from validation.
            MarkingToolWindow.CleanUpDoc()

        End Try
    End Sub

    ''' <summary>
    ''' A cancelled or failed pick throws, so the caller keeps its previous point and label.
    ''' </summary>
    Private Function GetPoint(civilTran As Transaction, civilEd As Editor, message As String) As Point3d

        ' The leading newline puts the prompt on a fresh command-line row.
        Dim ppo As New PromptPointOptions(vbNewLine & message)
        Dim ppr As PromptPointResult = civilEd.GetPoint(ppo)
        If ppr.Status <> PromptStatus.OK Then
            ' Any status other than OK is raised as a cancellation, including a keyword or an
            ' empty response.
            Throw New System.OperationCanceledException()
        End If
        Return ppr.Value

    End Function

    Private Sub LoadChevronStripingDropdown()

        Try
            ' ItemsSource is cleared first because WPF does not allow Items.Clear while an
            ' ItemsSource is bound.
            ComboBoxChevronStripe.ItemsSource = Nothing
            ComboBoxChevronStripe.Items.Clear()
            ' The items are the shared chevron history held in the settings, shown through their
            ' PayitemDisplay property.
            ComboBoxChevronStripe.ItemsSource = MarkingToolWindow.settings.ChevronPayItemHistory
            ComboBoxChevronStripe.DisplayMemberPath = "PayitemDisplay"


        Catch ex As Exception
            MessageBox.Show("Could not load striping", "Error", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try


    End Sub
    ''' <summary>
    ''' Also handles the refresh button. The previous selection is kept if the new list still
    ''' contains an equal item; otherwise the first entry is selected. For example, a selected "Ramp
    ''' A" that is still listed stays selected, but after it is removed from the drawing, index 0 is
    ''' chosen.
    ''' </summary>
    Private Sub LoadAlignmentNamesDropdown() Handles ButtonRefreshAlign.Click
        Try
            Dim temp = ComboBoxAlign.SelectedItem

            ComboBoxAlign.ItemsSource = Nothing
            ComboBoxAlign.Items.Clear()
            ComboBoxAlign.ItemsSource = Utilities.GetListOfAlignmentNames
            ' Contains uses item equality, so a name string that matches the old selection counts
            ' even though the list itself is new.
            If ComboBoxAlign.Items.Contains(temp) Then
                ComboBoxAlign.SelectedItem = temp
            Else
                ComboBoxAlign.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show("Could not load alignment names", "Error", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub


    ''' <summary>
    ''' Resetting the source drops any selection, so when no history item equals the given marking,
    ''' nothing is selected and the draw handler reports "No payitem selected.".
    ''' </summary>
    Private Sub UpdateChevronStripingDropdown(selectedPM As PavementMarking)
        LoadChevronStripingDropdown()
        For Each pm As PavementMarking In ComboBoxChevronStripe.Items
            ' Matching uses PavementMarking.Equals rather than reference identity, and every match
            ' is assigned, so with duplicates the last equal item stays selected.
            If pm.Equals(selectedPM) Then
                ComboBoxChevronStripe.SelectedValue = pm
            End If
        Next

    End Sub

End Class
