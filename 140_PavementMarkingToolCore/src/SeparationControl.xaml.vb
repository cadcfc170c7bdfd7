' Hosts a WPF panel inside AutoCAD that gathers everything needed to draw separator stripes
' between two drawing sides: a pay item, an alignment name, the two side curves, begin, reference
' and end points, the stripe type, spacing, tolerance and angle. Every pick and setting is stored
' on one DrawPavementMarkingSeparation instance, which the draw button validates and then asks to
' draw. The Loaded handler must run before any pick, because it captures the parent window that
' each side or point pick hides and then shows again. Clearing or unloading undoes highlights and
' calls CleanUpDoc so picked entities do not stay marked in the drawing.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports TalvoVioCore
Imports PayItemDataBase
Imports wImage = System.Windows.Controls.Image

Partial Public Class SeparationControl

    ''' <summary>
    ''' Assigned only in the Loaded handler; the pick handlers call Hide and Show on it, so a pick
    ''' made before the control has loaded would fail on Nothing.
    ''' </summary>
    Private parentWindow As Window = Nothing
    Private ent As Entity = Nothing
    ''' <summary>
    ''' Shared state for the whole panel: each handler writes its piece here, and
    ''' ButtonDrawChevrons_Click reads it all when it calls DrawSeparatorStripes.
    ''' </summary>
    Private separators As DrawPavementMarkingSeparation = Nothing

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        separators = New DrawPavementMarkingSeparation
    End Sub

    ''' <summary>
    ''' Starts the panel with a given pay item already chosen, so the dropdown opens on that marking
    ''' instead of on no selection.
    ''' </summary>
    Sub New(pi As Payitem)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim newSeperator As PavementMarking = New PavementMarking(pi)
        ' The marking is added to the separator history before the dropdown is rebuilt, so it is
        ' in the list that UpdateSeparatorStripingDropdown selects from.
        AddPavementMarkingHistory(AppSettings.HistoryType.seperator, newSeperator)
        UpdateSeparatorStripingDropdown(newSeperator)
        separators = New DrawPavementMarkingSeparation
        separators.PavementMarking = newSeperator
        ' XData is read from the pay item's ResultBuffer whenever the marking changes, so the
        ' drawn stripes carry that pay item's data.
        separators.XData = newSeperator.PavementPayItem.ResultBuffer
    End Sub

    Private Sub SeparationControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        parentWindow = Window.GetWindow(Me)
        ' If a constructor already selected a marking, the list is reloaded and that marking
        ' reselected; otherwise the history list is only loaded and nothing is selected.
        Dim selectedPM As PavementMarking = TryCast(ComboBoxSeparatorStripe.SelectedValue, PavementMarking)
        If selectedPM Is Nothing Then
            LoadSeparatorStripingDropdown()
        Else
            UpdateSeparatorStripingDropdown(selectedPM)
        End If
        LoadAlignmentNamesDropdown()
    End Sub

    Private Sub SeparationControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        ' Unloading runs the same document cleanup as Clear, but it does not undo highlights or
        ' reset the stored picks.
        CleanUpDoc()
    End Sub
    ''' <summary>
    ''' Resets the panel to its state before any picks: it unhighlights and releases both sides,
    ''' clears the three points and their labels, cleans up the document and redraws the screen.
    ''' </summary>
    Public Sub SeparationControl_Clear()

        If Not separators Is Nothing Then
            'Unhighlight any entities picked in multiple mode
            Dim doc = DocumentManager.MdiActiveDocument
            If Not doc Is Nothing Then
                ' Multi-select sides highlight each picked entity separately, so those entities
                ' are unhighlighted through their selection sets inside a locked document and
                ' transaction.
                Using doclock = doc.LockDocument
                    Using tr = doc.Database.TransactionManager.StartTransaction
                        Utilities.UnhighlightSelectionSet(tr, separators.Side1SelectionSet)
                        Utilities.UnhighlightSelectionSet(tr, separators.Side2SelectionSet)
                        tr.Commit()
                    End Using
                End Using
            End If
            'Unhighlight any selected lines or polylines
            If Not separators.Side1 Is Nothing Then
                separators.Side1.Unhighlight()
                separators.Side1.Dispose()
                separators.Side1 = Nothing
            End If
            If Not separators.Side2 Is Nothing Then
                separators.Side2.Unhighlight()
                separators.Side2.Dispose()
                separators.Side2 = Nothing
            End If
            ' Point3d is a structure, so Nothing gives its default value; the draw handler tests
            ' against the same default to decide that a point has not been picked.
            separators.BeginPoint = Nothing
            separators.ReferencePoint = Nothing
            separators.EndPoint = Nothing
            LabelBeginPoint.Content = ""
            LabelReferencePoint.Content = ""
            LabelEndPoint.Content = ""
        End If
        CleanUpDoc()
        'Refresh the AutoCAD drawing
        UpdateScreen()

    End Sub
    Private Sub ButtonSelectPayItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectPayItem.Click
        Dim payitemWindow As PayItemDatabaseWindow = New PayItemDatabaseWindow
        ' When the database window reports DontShow, no dialog opens and the current marking stays
        ' as it is.
        If payitemWindow.DontShow Then
            Exit Sub
        End If
        payitemWindow.ShowDialog()
        ' DialogResult is a nullable Boolean; a dialog closed without a result counts as False
        ' here, so the marking is not changed.
        If payitemWindow.DialogResult Then
            Dim newMarking As PavementMarking = New PavementMarking(payitemWindow.SelectedPayItem2)
            AddPavementMarkingHistory(AppSettings.HistoryType.seperator, newMarking)
            UpdateSeparatorStripingDropdown(newMarking)
            separators.PavementMarking = newMarking
            separators.XData = newMarking.PavementPayItem.ResultBuffer
        End If

    End Sub

    ''' <summary>
    ''' Serves both side buttons; a button whose name contains "side1" (in any case) fills Side1,
    ''' and any other button fills Side2.
    ''' </summary>
    Private Sub PickSide_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickSide1.Click, ButtonPickSide2.Click
        'Grab the active document
        Dim doc = DocumentManager.MdiActiveDocument
        'Grab the document's database
        Dim db = doc.Database
        'Grab the document's editor
        Dim ed = doc.Editor
        ' The parent window is hidden so the user can reach the drawing, and the Finally block
        ' shows it again after any result, including a cancel or an exception.
        Try
            'Hide all Windows to allow user interaction with the drawing
            parentWindow.Hide()

            Dim side1Button As Button = TryCast(sender, Button)
            If Not side1Button Is Nothing Then
                If side1Button.Name.ToLower.Contains("side1") Then
                    'Get the first entity from the user

                    If Not separators.Side1 Is Nothing Then
                        'Clean up the extenal collection
                        CleanUpDoc(separators.Side1.Id)

                        'Unhighlight any selected lines or polylines
                        separators.Side1.Unhighlight()
                        separators.Side1.Dispose()
                        separators.Side1 = Nothing
                    End If

                    'Lock the document
                    Using doclock = doc.LockDocument
                        'Start transaction
                        Using tr = db.TransactionManager.StartTransaction
                            Utilities.UnhighlightSelectionSet(tr, separators.Side1SelectionSet)
                            ' The side mode combo decides how the side is picked: an item
                            ' containing "single" prompts for one curve, and any other item takes
                            ' a selection set and builds a polyline from it.
                            If ComboBoxSide1.SelectedItem.Content.ToLower.Contains("single") Then
                                Dim ent = TalvoVioCore.PromptForEntityEndingEventHandler.GetEntity(doc, tr, "Select Side 1")
                                ' CType throws InvalidCastException when the picked object is not
                                ' a Curve; the outer Catch shows it as "Could not select side".
                                Dim selectedCurve = CType(ent.SelectedObject, Curve)
                                If Not selectedCurve Is Nothing Then
                                    'Add object to the local File and External Collections
                                    If ent.Remove Then ExternalCollection.Add(selectedCurve.Id)
                                    separators.Side1 = selectedCurve
                                    ed.WriteMessage(vbCrLf & "Selected " & ent.Message & vbCrLf)
                                End If
                                If Not separators.Side1 Is Nothing Then separators.Side1.Highlight()

                            Else
                                separators.Side1SelectionSet = separators.GetEntitySelectionSet(tr, ed, "Select Side 1")
                                ' In multiple mode Side1 is the polyline that Pline builds from
                                ' the whole selection set, while the selection set itself is kept
                                ' so Clear can unhighlight each member later.
                                separators.Side1 = Pline.CreatePolylineFromSelectionSet(separators.Side1SelectionSet)
                                For Each item As SelectedObject In separators.Side1SelectionSet
                                    ' Each selected entity is opened for read and highlighted, so
                                    ' the user sees every member of the set and not only the
                                    ' combined polyline.
                                    If IsDBNull(item) = False Then
                                        Dim selectedent As Entity = tr.GetObject(item.ObjectId, OpenMode.ForRead)
                                        If Not IsDBNull(selectedent) Then selectedent.Highlight()
                                    End If
                                Next
                            End If
                            tr.Commit()
                        End Using
                    End Using
                Else
                    ' Side 2 follows the same steps as Side 1, using ComboBoxSide2, Side2 and
                    ' Side2SelectionSet.
                    If Not separators.Side2 Is Nothing Then
                        'Clean up the external collection
                        CleanUpDoc(separators.Side2.Id)

                        'Unhighlight any selected lines or polylines
                        separators.Side2.Unhighlight()
                        separators.Side2.Dispose()
                        separators.Side2 = Nothing
                    End If

                    'Lock the document
                    Using doclock = doc.LockDocument
                        'Start transaction
                        Using tr = db.TransactionManager.StartTransaction
                            Utilities.UnhighlightSelectionSet(tr, separators.Side2SelectionSet)
                            If ComboBoxSide2.SelectedItem.Content.ToLower.Contains("single") Then
                                Dim ent = TalvoVioCore.PromptForEntityEndingEventHandler.GetEntity(doc, tr, "Select Side 2")
                                Dim selectedCurve = CType(ent.SelectedObject, Curve)
                                If Not selectedCurve Is Nothing Then
                                    'Add object to the local File and External Collections
                                    If ent.Remove Then ExternalCollection.Add(selectedCurve.Id)
                                    separators.Side2 = selectedCurve
                                    ed.WriteMessage(vbCrLf & "Selected " & ent.Message & vbCrLf)
                                End If
                                If Not separators.Side2 Is Nothing Then separators.Side2.Highlight()

                            Else
                                separators.Side2SelectionSet = separators.GetEntitySelectionSet(tr, ed, "Select Side 2")
                                separators.Side2 = Pline.CreatePolylineFromSelectionSet(separators.Side2SelectionSet)
                                For Each item As SelectedObject In separators.Side2SelectionSet
                                    If IsDBNull(item) = False Then
                                        Dim selectedent As Entity = tr.GetObject(item.ObjectId, OpenMode.ForRead)
                                        If Not IsDBNull(selectedent) Then selectedent.Highlight()
                                    End If
                                Next
                            End If
                            tr.Commit()
                        End Using
                    End Using

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("Could not select side: " & ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            parentWindow.Show()
        End Try

    End Sub

    ''' <summary>
    ''' Stores the begin point and shows it rounded to two decimals, e.g. (1234.5, 10) shows as
    ''' "(1234.50, 10.00)".
    ''' </summary>
    Private Sub ButtonPickBeginPoint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickBeginPoint.Click
        'Grab the active document
        Dim doc = DocumentManager.MdiActiveDocument
        'Grab the document's database
        Dim db = doc.Database
        'Grab the document's editor
        Dim ed = doc.Editor
        Try
            'Hide all Windows to allow user interaction with the drawing
            parentWindow.Hide()

            'Start transaction
            Using tr As Transaction = db.TransactionManager.StartTransaction
                ' When the pick is cancelled, GetPoint throws before this assignment, and the
                ' empty Catch leaves the earlier point and label unchanged.
                separators.BeginPoint = GetPoint(tr, ed, "Select begin point of the separators")
                LabelBeginPoint.Content = "(" & separators.BeginPoint.X.ToString("0.00") & ", " & separators.BeginPoint.Y.ToString("0.00") & ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try

    End Sub

    ''' <summary>
    ''' Works like the begin point pick but fills ReferencePoint and its label; a cancelled pick
    ''' keeps the earlier value.
    ''' </summary>
    Private Sub ButtonPickReferencePoint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickReferencePoint.Click
        'Grab the active document
        Dim doc = DocumentManager.MdiActiveDocument
        'Grab the document's database
        Dim db = doc.Database
        'Grab the document's editor
        Dim ed = doc.Editor
        Try
            'Hide all Windows to allow user interaction with the drawing
            parentWindow.Hide()

            'Start transaction
            Using tr As Transaction = db.TransactionManager.StartTransaction
                separators.ReferencePoint = GetPoint(tr, ed, "Select reference point of the separators")
                LabelReferencePoint.Content = "(" & separators.ReferencePoint.X.ToString("0.00") & ", " & separators.ReferencePoint.Y.ToString("0.00") & ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Works like the begin point pick but fills EndPoint and its label; a cancelled pick keeps the
    ''' earlier value.
    ''' </summary>
    Private Sub ButtonPickEndPoint_Click(sender As Object, e As RoutedEventArgs) Handles ButtonPickEndPoint.Click
        'Grab the active document
        Dim doc = DocumentManager.MdiActiveDocument
        'Grab the document's database
        Dim db = doc.Database
        'Grab the document's editor
        Dim ed = doc.Editor
        Try
            'Hide all Windows to allow user interaction with the drawing
            parentWindow.Hide()

            'Start transaction
            Using tr As Transaction = db.TransactionManager.StartTransaction
                separators.EndPoint = GetPoint(tr, ed, "Select end point of the separators")
                LabelEndPoint.Content = "(" & separators.EndPoint.X.ToString("0.00") & ", " & separators.EndPoint.Y.ToString("0.00") & ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try
    End Sub
    ''' <summary>
    ''' Shared point prompt for every picker on the panel; the message is placed on a new command
    ''' line, and the transaction argument is never used inside.
    ''' </summary>
    Private Function GetPoint(ByVal civilTran As Transaction, ByVal civilEd As Editor, ByVal message As String) As Point3d
        'Get the begin point
        Dim civilPpo As PromptPointOptions = New PromptPointOptions(vbCrLf & message)
        Dim civilPpr As PromptPointResult = civilEd.GetPoint(civilPpo)
        ' A prompt that does not end with a picked point raises an exception instead of returning a value.
        If civilPpr.Status <> PromptStatus.OK Then Throw New System.OperationCanceledException("Point selection was cancelled.")
        Return civilPpr.Value
    End Function

    ''' <summary>
    ''' Checks every input in a fixed order and stops at the first missing or invalid one with a
    ''' message; only when all checks pass does it hand the filled separators object to
    ''' DrawSeparatorStripes.
    ''' </summary>
    Private Sub ButtonDrawChevrons_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDrawChevrons.Click
        Try
            'Parse form data
            separators.PavementMarking = ComboBoxSeparatorStripe.SelectedValue
            If separators.PavementMarking Is Nothing Then
                MessageBox.Show("No payitem selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            Dim alignmentName As String = ComboBoxAlign.SelectedValue
            ' Choosing "none" (in any case) stores an empty alignment name; an empty selection
            ' makes ToLower throw, which the Catch reports as "Could not draw separators".
            If alignmentName.ToLower <> "none" Then
                separators.PavementMarking.PavementPayItem.Attributes.AlignmentName = alignmentName
            Else
                separators.PavementMarking.PavementPayItem.Attributes.AlignmentName = ""
            End If
            ' XData is read again after the alignment name changes, so the stored data includes
            ' that name.
            separators.XData = separators.PavementMarking.PavementPayItem.ResultBuffer

            If separators.Side1 Is Nothing Then
                MessageBox.Show("Side 1 not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            ElseIf separators.Side2 Is Nothing Then
                MessageBox.Show("Side 2 not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            ElseIf separators.BeginPoint = Nothing Then
                MessageBox.Show("Begin point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            ElseIf separators.ReferencePoint = Nothing Then
                MessageBox.Show("Reference point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            ElseIf separators.EndPoint = Nothing Then
                MessageBox.Show("End point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            Else
                ' Only an item whose content is "variable" selects the variable type; every other
                ' item draws fixed stripes.
                If ComboBoxStripeType.SelectedItem.Content.ToLower = "variable" Then
                    separators.SlashType = DrawPavementMarkingSeparation.Type.variable
                Else
                    separators.SlashType = DrawPavementMarkingSeparation.Type.Fixed
                End If
                Dim checkValue As String = TextBoxDistanceBetweenStripes.Text
                If IsNumeric(checkValue) Then
                    ' Spacing must be above zero: "12.5" is accepted, while "0", "-3" or
                    ' non-numeric text is rejected with the same message.
                    If CDbl(checkValue) > 0.0 Then
                        separators.DistanceBetweenPavementMarkings = CDbl(TextBoxDistanceBetweenStripes.Text)
                    Else
                        MessageBox.Show("Distance between separators must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("Distance between separators must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                    Exit Sub
                End If
                checkValue = TextBoxTolerance.Text
                If IsNumeric(checkValue) Then
                    ' A tolerance of zero is accepted.
                    If CDbl(checkValue) >= 0.0 Then
                        separators.Tolerance = CDbl(TextBoxTolerance.Text)
                    Else
                        MessageBox.Show("Tolerance must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                        Exit Sub
                    End If
                Else
                    MessageBox.Show("Tolerance must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                    Exit Sub
                End If
                ' After a two-point pick Tag holds the angle in radians and is used as it is.
                ' Otherwise the degree value in Text is converted, e.g. 90 × 0.0174533 = 1.5708 rad.
                If TypeOf TextBoxStripeAngle.Tag Is Double Then
                    ' The "R" format writes the radians so that CDbl reads back exactly the same
                    ' Double.
                    checkValue = CDbl(TextBoxStripeAngle.Tag).ToString("R")
                ElseIf Not String.IsNullOrWhiteSpace(TextBoxStripeAngle.Text) Then
                    checkValue = (CDbl(TextBoxStripeAngle.Text) * 0.017453292519943295).ToString
                Else
                    MessageBox.Show("Unable to read stripe angle.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                    Exit Sub
                End If
                If Not IsNumeric(checkValue) Then
                    MessageBox.Show("Stripe Angle must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Else
                    separators.SlashAngle = CDbl(checkValue)
                End If
            End If
            ' Reached only when no earlier check has exited; the Finally block still runs
            ' CleanUpDoc after an early Exit Sub or an exception.
            separators.DrawSeparatorStripes()
        Catch ex As Exception
            MessageBox.Show("Could not draw separators: " & ex.Message, "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            CleanUpDoc()
        End Try
    End Sub
    ''' <summary>
    ''' ItemsSource is set to Nothing before Items.Clear because WPF does not allow Items to be
    ''' changed while ItemsSource is bound; the list then shows each marking's PayitemDisplay
    ''' property.
    ''' </summary>
    Private Sub LoadSeparatorStripingDropdown()
        Try
            ComboBoxSeparatorStripe.ItemsSource = Nothing
            ComboBoxSeparatorStripe.Items.Clear()
            ComboBoxSeparatorStripe.ItemsSource = settings.SeperatorPayItemHistory
            ComboBoxSeparatorStripe.DisplayMemberPath = "PayitemDisplay"
        Catch ex As Exception
            MessageBox.Show("Could not load striping", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Also handles the refresh button; if the previous selection is still in the new name list it
    ''' stays selected, otherwise the first name is chosen.
    ''' </summary>
    Private Sub LoadAlignmentNamesDropdown() Handles ButtonRefreshAlign.Click
        Try
            Dim saveItem = ComboBoxAlign.SelectedItem
            ComboBoxAlign.ItemsSource = Nothing
            ComboBoxAlign.Items.Clear()
            ComboBoxAlign.ItemsSource = Utilities.GetListOfAlignmentNames()
            If ComboBoxAlign.Items.Contains(saveItem) Then
                ComboBoxAlign.SelectedItem = saveItem
            Else
                ComboBoxAlign.SelectedIndex = 0
            End If
        Catch ex As Exception
            MessageBox.Show("Could not load alignment names", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list from history, then selects the item that Equals the given marking; if
    ''' several match, the last one stays selected, and if none match, this loop selects nothing.
    ''' </summary>
    Private Sub UpdateSeparatorStripingDropdown(selectedPM As PavementMarking)
        LoadSeparatorStripingDropdown()

        For Each item As PavementMarking In ComboBoxSeparatorStripe.Items
            If item.Equals(selectedPM) Then
                ComboBoxSeparatorStripe.SelectedValue = item
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the stripe angle from two picked points, showing whole degrees in the text box and
    ''' keeping exact radians in Tag for the draw handler.
    ''' </summary>
    Private Sub ButtonAngleByTwoPoints_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAngleByTwoPoints.Click
        'Grab the active document
        Dim doc = DocumentManager.MdiActiveDocument
        'Grab the document's database
        Dim db = doc.Database
        'Grab the document's editor
        Dim ed = doc.Editor
        Try
            'Start transaction
            Using tr As Transaction = db.TransactionManager.StartTransaction
                'Get the begin point
                Dim beginPoint As Point3d = GetPoint(tr, ed, "Select first point")

                'Get the end point
                Dim endPoint As Point3d = GetPoint(tr, ed, "Select second point")
                ' Atan2 gives radians in (-π, π], which are turned into degrees; Int rounds down,
                ' so 30.7° shows as 30.
                Dim angle As Integer = Int(Math.Atan2(endPoint.Y - beginPoint.Y, (endPoint.X - beginPoint.X)) * (180 / Math.PI))
                ' Negative angles are moved into 0–359, e.g. points (0,0) and (1,-1) give -45°,
                ' which shows as 315.
                If angle < 0 Then angle = 360 + angle ' 360 + -45
                ' Setting Text fires TextChanged, which puts the text into Tag; Tag is therefore
                ' set to the radian Double only after this line, and swapping the two lines would
                ' leave a string in Tag.
                TextBoxStripeAngle.Text = angle.ToString
                ' Tag keeps the unshifted radians, e.g. -0.7854 for the 315° case above, and
                ' ButtonDrawChevrons_Click uses it as it is.
                TextBoxStripeAngle.Tag = Math.Atan2(endPoint.Y - beginPoint.Y, (endPoint.X - beginPoint.X))
            End Using
        Catch ex As Exception
            MessageBox.Show("Could not get striping angle by two points.", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit to the angle text puts the string into Tag, so a typed value replaces a two-point
    ''' angle and the draw handler reads it as degrees.
    ''' </summary>
    Private Sub TextBoxStripeAngle_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxStripeAngle.TextChanged
        Try
            TextBoxStripeAngle.Tag = TextBoxStripeAngle.Text
        Catch ex As Exception
            MessageBox.Show("Could not find striping angle.", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Class
