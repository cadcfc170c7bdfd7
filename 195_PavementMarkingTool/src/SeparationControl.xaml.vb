' Runs a WPF panel that collects everything needed to draw separator stripes between two sides in
' the active AutoCAD drawing, then hands it to a DrawPavementMarkingSeparation object. The
' separators field is the shared state. Each pick button hides the host window, prompts in the
' drawing, stores a curve, selection set or point on that object, and shows the window again. The
' draw button reads the dropdowns and text boxes, checks them in order, copies them onto the same
' object and calls DrawSeparatorStripes. MarkingToolWindow supplies the pay item history shown in
' the stripe dropdown, and a document cleanup that runs after drawing, clearing and unloading.
Imports TalvoVio
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Windows
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Document = Autodesk.AutoCAD.ApplicationServices.Document
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application

''' <summary>
''' Each instance creates its DrawPavementMarkingSeparation only in a constructor and never replaces
''' it, so every handler below reads and writes the same picks.
''' </summary>
Public Class SeparationControl

    ''' <summary>
    ''' The host window is found on Loaded, so the pick handlers rely on Loaded having run first;
    ''' they hide it during prompts and show it again in their Finally blocks.
    ''' </summary>
    Dim parentWindow As Window = Nothing

    Dim ent As Entity = Nothing 'entity used for selecting a text to use as a stripe

    ''' <summary>
    ''' Holds the pay item, XData, side curves, selection sets, points and stripe settings between
    ''' clicks until the draw button uses them.
    ''' </summary>
    Dim separators As DrawPavementMarkingSeparation = Nothing

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.separators = New DrawPavementMarkingSeparation
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Builds a control preset to the given pay item. The marking is added to the separator history
    ''' before the dropdown is reloaded from MarkingToolWindow.settings.SeperatorPayItemHistory and
    ''' matched against it.
    ''' </summary>
    Sub New(ByVal pi As PayItemDataBase.Payitem)
        MyBase.New()

        Me.InitializeComponent()

        ' Add any initialization code after InitializeComponent().
        Dim spm As PavementMarking = New PavementMarking(pi)
        MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.seperator, spm)
        UpdateSeparatorStripingDropdown(spm)

        Me.separators = New DrawPavementMarkingSeparation
        Me.separators.PavementMarking = spm
        ' XData is taken from the pay item now; the draw button rebuilds it later, after writing
        ' the alignment name.
        Me.separators.XData = spm.PavementPayItem.ResultBuffer
    End Sub

    Private Sub SeparationControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.parentWindow = Window.GetWindow(Me)
        ' A selection already present, such as one made by the pay item constructor, is kept by
        ' reloading the list and reselecting it; otherwise the list is only loaded.
        Dim selectedPM As PavementMarking = TryCast(Me.ComboBoxSeparatorStripe.SelectedValue, PavementMarking)
        If selectedPM Is Nothing Then
            LoadSeparatorStripingDropdown()
        Else
            UpdateSeparatorStripingDropdown(selectedPM)
        End If
        LoadAlignmentNamesDropdown()
    End Sub

    Private Sub SeparationControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        MarkingToolWindow.CleanUpDoc()
    End Sub

    Public Sub SeparationControl_Clear()
        'clear sepaators if it exists 
        If Not Me.separators Is Nothing Then
            'Unhighlight any entities picked in multiple mode
            Dim doc As Document = Application.DocumentManager.MdiActiveDocument
            If Not doc Is Nothing Then
                ' The lock is taken because this runs from the WPF panel rather than inside a
                ' command, and the database is read in the transaction.
                Using doc.LockDocument()
                    Using civilTran As Transaction = doc.Database.TransactionManager.StartTransaction()
                        ' Both selection sets are unhighlighted before the curves are disposed; a
                        ' Nothing set is skipped inside UnhighlightSelectionSet.
                        UnhighlightSelectionSet(civilTran, Me.separators.Side1SelectionSet)
                        UnhighlightSelectionSet(civilTran, Me.separators.Side2SelectionSet)
                        civilTran.Commit()
                    End Using
                End Using
            End If
            ' Each side curve is unhighlighted, disposed and set to Nothing, so the draw button's
            ' checks report that side as not selected.
            If Not Me.separators.Side1 Is Nothing Then
                Me.separators.Side1.Unhighlight()
                Me.separators.Side1.Dispose()
                Me.separators.Side1 = Nothing
            End If
            If Not Me.separators.Side2 Is Nothing Then
                Me.separators.Side2.Unhighlight()
                Me.separators.Side2.Dispose()
                Me.separators.Side2 = Nothing
            End If
            ' The point labels are blanked and the stored points are reset, so a later draw
            ' needs new picks.
            Me.separators.BeginPoint = Nothing
            Me.separators.ReferencePoint = Nothing
            Me.separators.EndPoint = Nothing
            Me.LabelBeginPoint.Content = ""
            Me.LabelReferencePoint.Content = ""
            Me.LabelEndPoint.Content = ""
        End If
        ' The cleanup and screen refresh run even when no separators object exists.
        MarkingToolWindow.CleanUpDoc()
        Application.UpdateScreen()
    End Sub

    ''' <summary>
    ''' Opens the pay item database dialog modally; nothing changes if DontShow is True or the
    ''' dialog does not return True.
    ''' </summary>
    Private Sub ButtonSelectPayItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectPayItem.Click

        Dim ds As New PayItemDatabaseWindow()
        If ds.DontShow Then Exit Sub
        ds.ShowDialog()

        'get item if okay is clicked
        If ds.DialogResult = True Then

            ' Repeats the pay item constructor's steps: record the history, reselect in the
            ' dropdown, then store the marking and its XData.
            Dim spm As PavementMarking = New PavementMarking(ds.SelectedPayItem2)
            MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.seperator, spm)
            UpdateSeparatorStripingDropdown(spm)

            Me.separators.PavementMarking = spm
            Me.separators.XData = spm.PavementPayItem.ResultBuffer
        End If

    End Sub

    ''' <summary>
    ''' Serves both pick buttons. The sender's name chooses the side, and any name without "side1"
    ''' is handled as side 2.
    ''' </summary>
    Private Sub PickSide_Click(ByVal sender As Object, e As RoutedEventArgs) Handles ButtonPickSide1.Click, ButtonPickSide2.Click

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try

            ' The host window is hidden so the drawing can take the pick; the Finally block shows
            ' it again even when the pick fails.
            parentWindow.Hide()

            Dim pickButton As Button = TryCast(sender, Button)

            If pickButton IsNot Nothing Then
                If pickButton.Name.ToLower.Contains("side1") Then

                    'clear sepaators if it exists 
                    If Not Me.separators.Side1 Is Nothing Then
                        ' The previous side 1 curve is passed to CleanUpDoc and released before
                        ' the new prompt, so a failed pick leaves side 1 as Nothing.
                        MarkingToolWindow.CleanUpDoc(Me.separators.Side1.Id)

                        Me.separators.Side1.Unhighlight()
                        Me.separators.Side1.Dispose()
                        Me.separators.Side1 = Nothing
                    End If

                    Using doc.LockDocument()
                        Using civilTran As Transaction = db.TransactionManager.StartTransaction
                            ' Highlights left by a previous multiple pick are removed first.
                            UnhighlightSelectionSet(civilTran, Me.separators.Side1SelectionSet)
                            'get selection set and then get curve

                            If Me.ComboBoxSide1.SelectedItem.Content.ToLower.Contains("single") Then

                                ' Single mode is chosen when the mode text contains "single" in
                                ' any case. One entity is prompted for, and when its Remove flag
                                ' is set the curve's id is added to
                                ' MarkingToolWindow.ExternalCollection.
                                Dim CivilSelEnt As SelectedEntity = PromptForEntityEndingEventHandler.GetEntity(doc, civilTran, "Select Side 1")

                                Dim pcv As Curve = CivilSelEnt.SelectedObject
                                If Not pcv Is Nothing Then
                                    If CivilSelEnt.Remove Then MarkingToolWindow.ExternalCollection.Add(pcv.Id)
                                    Me.separators.Side1 = pcv
                                    ed.WriteMessage(vbNewLine + "Selected " + CivilSelEnt.Message + vbNewLine)
                                End If
                                ' The curve is highlighted only when one was stored.
                                If Not Me.separators.Side1 Is Nothing Then
                                    Me.separators.Side1.Highlight()
                                End If

                            Else
                                ' Multiple mode keeps the selection set so it can be unhighlighted
                                ' later. It builds one curve from the set with
                                ' Pline.CreatePolylineFromSelectionSet, and highlights every
                                ' member entity.
                                Me.separators.Side1SelectionSet = Me.separators.GetEntitySelectionSet(civilTran, ed, "Select Side 1")
                                Me.separators.Side1 = Pline.CreatePolylineFromSelectionSet(Me.separators.Side1SelectionSet)
                                For Each selobj As SelectedObject In Me.separators.Side1SelectionSet
                                    If Not IsDBNull(selobj) Then

                                        Dim ent As Entity = civilTran.GetObject(selobj.ObjectId, OpenMode.ForRead)
                                        If Not IsDBNull(ent) Then
                                            ent.Highlight()
                                        End If
                                    End If
                                Next
                            End If
                            ' Commit ends the transaction; the entities here were opened only for
                            ' read.
                            civilTran.Commit()
                        End Using
                    End Using
                Else

                    'clear sepaators if it exists 
                    If Not Me.separators.Side2 Is Nothing Then
                        ' Side 2 follows the same steps as side 1, using its own combo box,
                        ' selection set and prompt.
                        MarkingToolWindow.CleanUpDoc(Me.separators.Side2.Id)

                        Me.separators.Side2.Unhighlight()
                        Me.separators.Side2.Dispose()
                        Me.separators.Side2 = Nothing
                    End If

                    Using doc.LockDocument()
                        Using civilTran As Transaction = db.TransactionManager.StartTransaction
                            UnhighlightSelectionSet(civilTran, Me.separators.Side2SelectionSet)
                            'get selection set and then get curve
                            If Me.ComboBoxSide2.SelectedItem.Content.ToLower.Contains("single") Then

                                Dim CivilSelEnt As SelectedEntity = PromptForEntityEndingEventHandler.GetEntity(doc, civilTran, "Select Side 2")

                                Dim pcv As Curve = CivilSelEnt.SelectedObject
                                If Not pcv Is Nothing Then
                                    If CivilSelEnt.Remove Then MarkingToolWindow.ExternalCollection.Add(pcv.Id)
                                    Me.separators.Side2 = pcv
                                    ed.WriteMessage(vbNewLine + "Selected " + CivilSelEnt.Message + vbNewLine)
                                End If
                                If Not Me.separators.Side2 Is Nothing Then
                                    Me.separators.Side2.Highlight()
                                End If
                            Else
                                Me.separators.Side2SelectionSet = Me.separators.GetEntitySelectionSet(civilTran, ed, "Select Side 2")
                                Me.separators.Side2 = Pline.CreatePolylineFromSelectionSet(Me.separators.Side2SelectionSet)
                                For Each selobj As SelectedObject In Me.separators.Side2SelectionSet
                                    If Not IsDBNull(selobj) Then

                                        Dim ent As Entity = civilTran.GetObject(selobj.ObjectId, OpenMode.ForRead)
                                        If Not IsDBNull(ent) Then
                                            ent.Highlight()
                                        End If
                                    End If
                                Next
                            End If
                            civilTran.Commit()
                        End Using
                    End Using
                End If
            End If

        Catch ex As Exception
            ' Any failure during either pick ends here with one message, and the window is still
            ' shown again by Finally.
            MessageBox.Show("Could not select side.", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            parentWindow.Show()
        End Try

    End Sub

    ''' <summary>
    ''' Unhighlights each entity in a stored selection set. Nothing is ignored, and erased ids are
    ''' skipped because opening an erased object with GetObject throws.
    ''' </summary>
    Private Sub UnhighlightSelectionSet(ByVal civilTran As Transaction, ByVal selSet As SelectionSet)
        If selSet Is Nothing Then Exit Sub
        For Each selobj As SelectedObject In selSet
            If Not selobj Is Nothing AndAlso Not selobj.ObjectId.IsErased Then
                Dim ent As Entity = civilTran.GetObject(selobj.ObjectId, OpenMode.ForRead)
                If Not ent Is Nothing Then ent.Unhighlight()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Stores the begin point and shows it rounded to two decimals; for example, X 12.3456 and Y
    ''' 7.8 display as (12.35, 7.80).
    ''' </summary>
    Private Sub ButtonPickBeginPoint_Click(ByVal sender As Object, e As RoutedEventArgs) Handles ButtonPickBeginPoint.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        ' The empty Catch absorbs the cancel thrown by GetPoint, and the window is shown again
        ' either way.
        Try
            parentWindow.Hide()

            Using civilTran As Transaction = db.TransactionManager.StartTransaction()
                'get and set the begin point
                Me.separators.BeginPoint = GetPoint(civilTran, ed, "Select begin point of the separators")
                Me.LabelBeginPoint.Content = "(" + Me.separators.BeginPoint.X.ToString("0.00") + ", " + Me.separators.BeginPoint.Y.ToString("0.00") + ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same pattern as the begin point, writing ReferencePoint and its label.
    ''' </summary>
    Private Sub ButtonPickReferencePoint_Click(ByVal sender As Object, e As RoutedEventArgs) Handles ButtonPickReferencePoint.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            parentWindow.Hide()

            Using civilTran As Transaction = db.TransactionManager.StartTransaction()
                'get and set the reference point
                Me.separators.ReferencePoint = GetPoint(civilTran, ed, "Select reference point of the separators")
                Me.LabelReferencePoint.Content = "(" + Me.separators.ReferencePoint.X.ToString("0.00") + ", " + Me.separators.ReferencePoint.Y.ToString("0.00") + ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same pattern as the begin point, writing EndPoint and its label.
    ''' </summary>
    Private Sub ButtonPickEndPoint_Click(ByVal sender As Object, e As RoutedEventArgs) Handles ButtonPickEndPoint.Click
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            parentWindow.Hide()

            Using civilTran As Transaction = db.TransactionManager.StartTransaction()
                'get and set the end point
                Me.separators.EndPoint = GetPoint(civilTran, ed, "Select end point of the separators")
                Me.LabelEndPoint.Content = "(" + Me.separators.EndPoint.X.ToString("0.00") + ", " + Me.separators.EndPoint.Y.ToString("0.00") + ")"
            End Using
        Catch ex As Exception
        Finally
            parentWindow.Show()
        End Try
    End Sub

    'prompt for and return a point
    Private Function GetPoint(ByVal civilTran As Transaction, ByVal civilEd As Editor, ByVal message As String) As Point3d
        ' The leading newline starts the prompt on a fresh command line.
        Dim pntOps As PromptPointOptions = New PromptPointOptions(vbNewLine + message)
        Dim pntRes As PromptPointResult = civilEd.GetPoint(pntOps)
        ' A cancelled or failed pick throws, so the caller keeps its previous point and label.
        If pntRes.Status <> PromptStatus.OK Then Throw New System.OperationCanceledException()
        Return pntRes.Value
    End Function

    ''' <summary>
    ''' Checks the inputs in a fixed order and stops at the first missing or bad value with a
    ''' message. Because the checks sit inside Try, the Finally cleanup also runs on each early Exit
    ''' Sub.
    ''' </summary>
    Private Sub ButtonDrawChevrons_Click(ByVal sender As Object, e As RoutedEventArgs) Handles ButtonDrawChevrons.Click

        Try

            'set the pavement marking 
            Me.separators.PavementMarking = CType(Me.ComboBoxSeparatorStripe.SelectedValue, PavementMarking)

            ' The dropdown's selected value is the marking to draw; with no selection the cast
            ' yields Nothing and drawing stops here.
            If Me.separators.PavementMarking Is Nothing Then
                MessageBox.Show("No payitem selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If

            ' The alignment name is written into the pay item attributes before XData is rebuilt
            ' from ResultBuffer, so the stored XData carries the current name. A Nothing selection
            ' makes ToLower throw, which the outer Catch reports.
            Dim item As String = ComboBoxAlign.SelectedValue
            'If the name is None, set it to an empty string, because Civil 3D gets confused
            If item.ToLower() <> "none" Then
                Me.separators.PavementMarking.PavementPayItem.Attributes.AlignmentName = item
            Else
                Me.separators.PavementMarking.PavementPayItem.Attributes.AlignmentName = ""
            End If
            Me.separators.XData = Me.separators.PavementMarking.PavementPayItem.ResultBuffer()

            'check to ensure the sides are chosen 
            If Me.separators.Side1 Is Nothing Then
                MessageBox.Show("Side 1 not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            If Me.separators.Side2 Is Nothing Then
                MessageBox.Show("Side 2 not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If

            'check to ensure begin, reference, and end points are chosen
            If Me.separators.BeginPoint = Nothing Then
                ' Point3d is a structure, so comparing with Nothing compares against its default,
                ' the origin; SeparationControl_Clear resets the points to that same value.
                MessageBox.Show("Begin point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            If Me.separators.ReferencePoint = Nothing Then
                MessageBox.Show("Reference point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            If Me.separators.EndPoint = Nothing Then
                MessageBox.Show("End point not selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If

            'get the type, as continuous or variable
            If Me.ComboBoxStripeType.SelectedItem.Content.ToLower = "variable" Then
                ' Only the text "variable", in any case, selects Variable; every other choice
                ' gives Continuous.
                Me.separators.SlashType = DrawPavementMarkingSeparation.Type.Variable
            Else
                Me.separators.SlashType = DrawPavementMarkingSeparation.Type.Continuous
            End If

            'get and set the distance along reference between the separators
            Dim tmpStr As String = TextBoxDistanceBetweenStripes.Text
            ' The distance must be numeric and greater than zero: "0" or "-2" is rejected, while
            ' "12.5" is stored as 12.5.
            If Not IsNumeric(tmpStr) Then
                MessageBox.Show("Distance between separators must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            If CType(tmpStr, Double) <= 0 Then
                MessageBox.Show("Distance between separators must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            Me.separators.DistanceBetweenPavementMarkings = CType(TextBoxDistanceBetweenStripes.Text, Double)

            'get and set tolerance
            tmpStr = TextBoxTolerance.Text
            ' Unlike the distance, tolerance allows zero: "0" passes and "-0.1" is rejected.
            If Not IsNumeric(tmpStr) Then
                MessageBox.Show("Tolerance must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            If CType(tmpStr, Double) < 0 Then
                MessageBox.Show("Tolerance must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If
            Me.separators.Tolerance = CType(TextBoxTolerance.Text, Double)

            'get and set final angle
            If TypeOf TextBoxStripeAngle.Tag Is Double Then
                ' After a two-point pick Tag holds the angle in radians and is used directly.
                ' Otherwise the degree value in the text box is converted. For example, 45 becomes
                ' 45 × π / 180 ≈ 0.7854 radians.
                tmpStr = CType(TextBoxStripeAngle.Tag, Double).ToString("R")
            ElseIf Not String.IsNullOrWhiteSpace(TextBoxStripeAngle.Text) Then
                tmpStr = (CType(TextBoxStripeAngle.Text, Double) * (Math.PI / 180)).ToString()
            Else
                MessageBox.Show("Unable to read stripe angle.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Exit Sub
            End If

            If Not IsNumeric(tmpStr) Then
                MessageBox.Show("Stripe Angle must be a positive number.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
            Else
                ' SlashAngle receives radians from either branch; the "R" format used for the
                ' picked value keeps the double exact through the string round trip.
                Me.separators.SlashAngle = CType(tmpStr, Double)
            End If

            'draw the separators
            Me.separators.DrawSeparatorStripes()

        Catch ex As Exception
            ' Any exception while reading inputs or drawing ends here with one generic message.
            MessageBox.Show("Could not draw separators.", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally

            ' Runs after every attempt, including the early returns for bad input.
            MarkingToolWindow.CleanUpDoc()

        End Try

    End Sub

    ''' <summary>
    ''' ItemsSource is cleared before Items.Clear because WPF does not allow editing Items while a
    ''' source is bound. The history list is then bound and displayed through its PayitemDisplay
    ''' property.
    ''' </summary>
    Private Sub LoadSeparatorStripingDropdown()

        Try
            Me.ComboBoxSeparatorStripe.ItemsSource = Nothing
            Me.ComboBoxSeparatorStripe.Items.Clear()
            Me.ComboBoxSeparatorStripe.ItemsSource = MarkingToolWindow.settings.SeperatorPayItemHistory
            Me.ComboBoxSeparatorStripe.DisplayMemberPath = "PayitemDisplay"
        Catch ex As Exception
            MessageBox.Show("Could not load striping", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Also handles the refresh button, since VB accepts a handler without the event's parameters.
    ''' The earlier selection is kept when the reloaded names still contain it, matched by value
    ''' through Equals; otherwise the first name is selected.
    ''' </summary>
    Private Sub LoadAlignmentNamesDropdown() Handles ButtonRefreshAlign.Click

        Try
            Dim item As Object = ComboBoxAlign.SelectedItem

            Me.ComboBoxAlign.ItemsSource = Nothing
            Me.ComboBoxAlign.Items.Clear()
            Me.ComboBoxAlign.ItemsSource = Utilities.GetListOfAlignmentNames()

            If Me.ComboBoxAlign.Items.Contains(item) Then
                Me.ComboBoxAlign.SelectedItem = item
            Else
                Me.ComboBoxAlign.SelectedIndex = 0
            End If

        Catch ex As Exception
            MessageBox.Show("Could not load alignment names", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the history and selects the entry that Equals the given marking, so matching follows
    ''' PavementMarking's own equality; if several entries match, the last one wins.
    ''' </summary>
    Private Sub UpdateSeparatorStripingDropdown(ByVal selectedPM As PavementMarking)

        LoadSeparatorStripingDropdown()

        For Each item As PavementMarking In Me.ComboBoxSeparatorStripe.Items
            If item.Equals(selectedPM) Then
                Me.ComboBoxSeparatorStripe.SelectedValue = item
            End If
        Next

    End Sub

    ''' <summary>
    ''' Derives the stripe angle from two picked points without hiding the host window. For example,
    ''' (0,0) to (-1,-2) gives Atan2 ≈ -2.0344 radians, which is ≈ -116.57 degrees. That floors to
    ''' -117 and wraps to 243 in the text box, while Tag keeps -2.0344.
    ''' </summary>
    Private Sub ButtonAngleByTwoPoints_Click(ByVal sender As Object, e As RoutedEventArgs) Handles ButtonAngleByTwoPoints.Click

        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            Using civilTran As Transaction = db.TransactionManager.StartTransaction()
                Dim point1 As Point3d = GetPoint(civilTran, ed, "Select first point")
                Dim point2 As Point3d = GetPoint(civilTran, ed, "Select second point")

                ' Int rounds down, so a negative angle moves to the next lower whole degree before
                ' 360 is added.
                Dim finalAngle As Integer = Int(Math.Atan2(point2.Y - point1.Y, point2.X - point1.X) * (180 / Math.PI))
                If finalAngle < 0 Then finalAngle = 360 + finalAngle

                ' Text is set before Tag because the TextChanged handler below overwrites Tag with
                ' the text string; setting Tag last leaves the exact radians there for the draw
                ' button.
                TextBoxStripeAngle.Text = finalAngle.ToString()
                TextBoxStripeAngle.Tag = Math.Atan2(point2.Y - point1.Y, point2.X - point1.X)

            End Using
        Catch ex As Exception
            MessageBox.Show("Could not get striping angle by two points.", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Any edit to the text replaces Tag with a string, so the draw button stops using the picked
    ''' radians and converts the degree text instead.
    ''' </summary>
    Private Sub TextBoxStripeAngle_TextChanged(sender As Object, e As TextChangedEventArgs) Handles TextBoxStripeAngle.TextChanged

        Try
            TextBoxStripeAngle.Tag = TextBoxStripeAngle.Text
        Catch ex As Exception
            MessageBox.Show("Could not find striping angle.", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

End Class
