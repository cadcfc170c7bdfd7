' Drives a WPF panel that gathers the inputs for drawing pavement striping along a picked curve or
' Civil 3D alignment, then hands them to TalvoVioCore.DrawPavmentMarkings. The inside and optional
' outside PavementMarking choices come from the pay item dialog or from constructor arguments.
' Each choice is added to the AppSettings history, and the combo boxes are rebound to that
' history. The reference entity is picked in the drawing while the host window is hidden. Its
' begin and end points are kept in the Tag of the point text boxes, while Text shows a station or
' coordinates. Clearing or unloading the panel unhighlights and disposes the kept curve.
Imports System.Windows
Imports System.Windows.Controls
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports TalvoVioCore
Imports PayItemDataBase

Partial Public Class StripingControl
    Private parentWindow As Window = Nothing
    Private ent As Autodesk.AutoCAD.DatabaseServices.Entity = Nothing
    ''' <summary>
    ''' This is the picked reference curve, and it stays highlighted in the drawing after its
    ''' transaction ends. StripingControl_Clear and entity reselection unhighlight and dispose it.
    ''' </summary>
    Private curveEntity As Curve = Nothing
    ''' <summary>
    ''' This is set only when the reference is a Civil 3D alignment. When it is set, points are
    ''' displayed and parsed as stations; otherwise they are plain coordinates.
    ''' </summary>
    Private selAlignment As Autodesk.Civil.DatabaseServices.Alignment = Nothing
    ''' <summary>
    ''' These markings are passed to the drawer. The outside one can be the very same object as the
    ''' inside one while the use-inside box is checked.
    ''' </summary>
    Private selectedInsidePM As PavementMarking = Nothing
    Private selectedOutsidePM As PavementMarking = Nothing

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LoadStripingDropdown(Me.ButtonInside)
        LoadStripingDropdown(Me.ButtonOutside)
    End Sub

    ''' <summary>
    ''' Presets the inside marking from a pay item, records it in the inside history and preselects
    ''' it. If the pay item names an alignment, that alignment is loaded as the reference. Only the
    ''' inside drop-down is bound here.
    ''' </summary>
    Public Sub New(pi As Payitem)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim newMarking As New PavementMarking(pi)
        settings.AddPavementMarkingHistory(AppSettings.HistoryType.insidestripe, newMarking)
        UpdateStripingDropdown(Me.ButtonInside, newMarking)
        selectedInsidePM = newMarking
        LoadAlignment(newMarking)
        Me.ButtonOutside.IsEnabled = True
        Me.ComboBoxOutsideStripe.IsEnabled = True
        Me.ComboBoxJustification.IsEnabled = True
    End Sub

    ''' <summary>
    ''' Handles the inside marking the same way as the one-item constructor. It then turns on the
    ''' outside controls, and records and preselects the second pay item as the outside marking.
    ''' </summary>
    Public Sub New(pi As Payitem, pi2 As Payitem)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim newMarking As New PavementMarking(pi)
        settings.AddPavementMarkingHistory(AppSettings.HistoryType.insidestripe, newMarking)
        UpdateStripingDropdown(Me.ButtonInside, newMarking)
        selectedInsidePM = newMarking
        LoadAlignment(newMarking)
        Me.ButtonOutside.IsEnabled = True
        Me.LabelDistance.IsEnabled = True
        Me.TextBoxDistance.IsEnabled = True
        Me.ComboBoxOutsideStripe.IsEnabled = True
        Me.TextBoxEndOffset.IsEnabled = True
        ' Checking this raises EnableOutside_CheckedChanged, which enables the same outside
        ' controls again.
        Me.EnableOutside.IsChecked = True
        Me.ComboBoxJustification.IsEnabled = True

        Dim newMarking2 As New PavementMarking(pi2)
        settings.AddPavementMarkingHistory(AppSettings.HistoryType.outsidestripe, newMarking2)
        UpdateStripingDropdown(Me.ButtonOutside, newMarking2)
        selectedOutsidePM = newMarking2

    End Sub

    ''' <summary>
    ''' Looks up the alignment by the name stored in the marking's pay item attributes; an empty
    ''' name leaves the current reference untouched. On success, the alignment is highlighted and
    ''' its full station range fills the begin and end boxes, e.g. a starting station of 1000 shows
    ''' as 10+00.00. Any failure shows a message and resets the panel through StripingControl_Clear.
    ''' </summary>
    Public Sub LoadAlignment(pm As PavementMarking)

        Dim alignmentCheck As String = String.Empty


        Dim civillAlignment As Autodesk.Civil.DatabaseServices.Alignment = Nothing
        Try
            If pm.PavementPayItem.Attributes.AlignmentName <> "" Then
                civillAlignment = Utilities.GetAlignmentByName(pm.PavementPayItem.Attributes.AlignmentName)
                selAlignment = civillAlignment
                ' Alignment derives from Curve, so the same object serves as the generic curve
                ' used for highlighting and drawing.
                curveEntity = CType(selAlignment, Autodesk.AutoCAD.DatabaseServices.Curve)
                curveEntity.Highlight()
                Me.LabelSelectedEntity.Content = civillAlignment.Name
                Me.TextBoxBeginPoint.Text = $"{(selAlignment.StartingStation).ToString("00+00.00")}"
                ' Tag keeps the exact Point3d that ButtonDrawStripes_Click reads; Text is only for
                ' display.
                Me.TextBoxBeginPoint.Tag = curveEntity.StartPoint
                Me.TextBoxEndPoint.Text = $"{(selAlignment.EndingStation).ToString("00+00.00")}"
                Me.TextBoxEndPoint.Tag = curveEntity.EndPoint
            End If
        Catch ex As System.Exception
            MessageBox.Show("Unable to load alignment from Entity Manager. - Error - " & ex.Message)
            StripingControl_Clear()
        End Try
    End Sub

    Private Sub StripingControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        parentWindow = Window.GetWindow(Me)
        ' The end offset only matters in perpendicular mode, so it starts hidden until
        ' CheckBoxPerpendicularToggle is checked.
        Me.LableEndOffset.Visibility = Windows.Visibility.Hidden
        Me.TextBoxEndOffset.Visibility = Windows.Visibility.Hidden
        LoadAlignmentNamesDropdown()
    End Sub

    Private Sub StripingControl_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        settings.CleanUpDoc()
        StripingControl_Clear()

    End Sub

    Public Sub StripingControl_Clear()

        If curveEntity IsNot Nothing Then
            Me.LabelSelectedEntity.Content = ""
            Me.TextBoxBeginPoint.Text = ""
            Me.TextBoxEndPoint.Text = ""
            Me.TextBoxBeginBuffer.Text = ""
            Me.TextBoxEndBuffer.Text = ""
            ' The highlight is removed while the object is still usable. The wrapper is then
            ' disposed and both references dropped, so a later pick starts fresh.
            curveEntity.Unhighlight()
            curveEntity.Dispose()
            curveEntity = Nothing
            selAlignment = Nothing
        End If

        settings.CleanUpDoc()
        ' Forces a redraw so the removed highlight disappears from the screen at once.
        Core.Application.UpdateScreen()
    End Sub

    ''' <summary>
    ''' Shared handler for both stripe buttons; a case-insensitive Name comparison tells them apart.
    ''' It opens the pay item database dialog modally, then turns the chosen pay item into a new
    ''' PavementMarking. That marking is stored in history and selected in the matching drop-down.
    ''' </summary>
    Private Sub ButtonsSelectPayItem_Click(sender As Object, e As RoutedEventArgs) Handles ButtonInside.Click, ButtonOutside.Click

        Try
            Dim clickedButton As Button = TryCast(sender, Button)
            If clickedButton IsNot Nothing AndAlso (clickedButton.Name.ToLower() = Me.ButtonInside.Name.ToLower() Or clickedButton.Name.ToLower() = Me.ButtonOutside.Name.ToLower()) Then
                Dim pid As New PayItemDatabaseWindow()
                ' With use-inside checked, the outside marking is tied to the inside one, so the
                ' dialog is not even opened.
                If clickedButton.Name.ToLower() = Me.ButtonOutside.Name.ToLower() AndAlso Me.UseInside.IsChecked Then
                    MessageBox.Show("You have use inside stripe for outside stripe selected.  Please uncheck the checkbox to select a different stripe.", "Cannot Select Outside Stripe", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.None)
                    Return
                End If
                ' DontShow lets the dialog decline to open; the handler then exits without
                ' changing anything.
                If pid.DontShow Then
                    Return
                Else
                    pid.ShowDialog()
                End If
                ' A null SelectedPayItem2 after the dialog closes means nothing was chosen, and
                ' both markings stay as they were.
                If pid.SelectedPayItem2 IsNot Nothing Then
                    If clickedButton.Name.ToLower() = Me.ButtonInside.Name.ToLower() Then
                        Dim newMarking As New PavementMarking(pid.SelectedPayItem2)
                        settings.AddPavementMarkingHistory(AppSettings.HistoryType.insidestripe, newMarking)
                        UpdateStripingDropdown(Me.ButtonInside, newMarking)
                        selectedInsidePM = newMarking
                        ' Keeps the outside marking in step when it mirrors the inside one.
                        If Me.UseInside.IsChecked Then
                            UseInsideForOutside()
                        End If
                    Else
                        If Me.UseInside.IsChecked Then
                            MessageBox.Show("You have use inside stripe for outside stripe selected.  Please uncheck the checkbox to select a different stripe.", "Cannot Select Outside Stripe", MessageBoxButton.OK, MessageBoxImage.Warning, MessageBoxResult.OK, MessageBoxOptions.None)
                        Else
                            Dim newMarking As New PavementMarking(pid.SelectedPayItem2)
                            settings.AddPavementMarkingHistory(AppSettings.HistoryType.outsidestripe, newMarking)
                            UpdateStripingDropdown(Me.ButtonOutside, newMarking)
                            selectedOutsidePM = newMarking
                            ' Enabling this combo also enables the stripe distance fields through
                            ' LabelOutsideStripe_IsEnabledChanged.
                            Me.ComboBoxOutsideStripe.IsEnabled = True
                        End If

                    End If
                End If
            End If

        Catch ex As System.Exception
            MessageBox.Show("Error retrieving payitem database: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user pick the reference entity in the drawing. Any previous curve is released
    ''' first. The document is then locked, a transaction opened, and the host window hidden so the
    ''' drawing can take input. The Finally block shows the window again whatever happens.
    ''' </summary>
    Private Sub ButtonSelectEntity_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectEntity.Click

        Dim doc As Document = Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor


        Try
            settings.CleanUpDoc()
            If curveEntity IsNot Nothing Then
                Me.LabelSelectedEntity.Content = ""
                Me.TextBoxBeginPoint.Text = ""
                Me.TextBoxEndPoint.Text = ""
                Me.TextBoxBeginBuffer.Text = ""
                Me.TextBoxEndBuffer.Text = ""
                curveEntity.Unhighlight()
                curveEntity.Dispose()
                curveEntity = Nothing
                selAlignment = Nothing
            End If

            Using docLock As DocumentLock = doc.LockDocument
                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    Me.parentWindow.Hide()
                    Dim message As String = "Select an object"
                    Dim selection As SelectedEntity = TalvoVioCore.PromptForEntityEndingEventHandler.GetEntity(doc, tr, message)
                    ' If the picked object is not a Curve, this cast throws; the Catch then
                    ' reports the error on the command line.
                    Dim selectedCurve As Curve = CType(selection.SelectedObject, Curve)
                    If selectedCurve IsNot Nothing Then
                        ' TryCast gives Nothing for curves that are not alignments, which switches
                        ' the display below to coordinates.
                        selAlignment = TryCast(selectedCurve, Autodesk.Civil.DatabaseServices.Alignment)
                        If selection.Remove = True Then
                            settings.ExternalCollection.Add(selectedCurve.Id)
                        End If

                        ' The curve object is kept after the transaction commits. It stays
                        ' referenced until StripingControl_Clear or the next pick disposes it.
                        curveEntity = selectedCurve
                        ed.WriteMessage(vbCrLf & "Selected " & selection.Message & vbCrLf)
                        curveEntity.Highlight()
                        Me.LabelSelectedEntity.Content = selection.Message
                        If selAlignment IsNot Nothing Then
                            Me.TextBoxBeginPoint.Text = $"{(selAlignment.StartingStation).ToString("00+00.00")}"
                            Me.TextBoxBeginPoint.Tag = curveEntity.StartPoint
                            Me.TextBoxEndPoint.Text = $"{(selAlignment.EndingStation).ToString("00+00.00")}"
                            Me.TextBoxEndPoint.Tag = curveEntity.EndPoint
                        Else
                            ' Coordinates use the 0.## format, so 12.3456 shows as 12.35 and 7
                            ' shows as 7.
                            Me.TextBoxBeginPoint.Text = $"({curveEntity.StartPoint.X.ToString("0.##")}, {curveEntity.StartPoint.Y.ToString("0.##")}, {curveEntity.StartPoint.Z.ToString("0.##")})"
                            Me.TextBoxBeginPoint.Tag = curveEntity.StartPoint
                            Me.TextBoxEndPoint.Text = $"({curveEntity.EndPoint.X.ToString("0.##")}, {curveEntity.EndPoint.Y.ToString("0.##")}, {curveEntity.EndPoint.Z.ToString("0.##")})"
                            Me.TextBoxEndPoint.Tag = curveEntity.EndPoint
                        End If
                    Else
                        ed.WriteMessage(vbCrLf & "No entity selected, or selected entity could not be processed." & vbCrLf)
                    End If

                    tr.Commit()
                End Using

            End Using

        Catch ex As System.Exception
            ed.WriteMessage("Could not select a reference entity.  - " & ex.Message)
            If ent IsNot Nothing Then
                ent.Unhighlight()
            End If

        Finally
            Me.parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for the begin and end point buttons. The user picks a point on the current
    ''' reference curve through PointMonitorEventHandlers.GetPointOnCurve. The result goes to the
    ''' matching text box, as a station for alignments and as coordinates otherwise.
    ''' </summary>
    Private Sub ButtonsSelectBeginAndEndPoints_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSelectBeginPoint.Click, ButtonSelectEndPoint.Click
        Try
            Me.parentWindow.Hide()

            Dim clickedButton As Button = TryCast(sender, Button)
            If clickedButton IsNot Nothing AndAlso (clickedButton.Name.ToLower() = Me.ButtonSelectBeginPoint.Name.ToLower() Or clickedButton.Name.ToLower() = Me.ButtonSelectEndPoint.Name.ToLower()) Then
                Dim handlers As New PointMonitorEventHandlers
                Dim pointToReturn As Point3d = handlers.GetPointOnCurve(curveEntity)
                ' Exit Sub still runs the Finally block, so the host window is shown again.
                If pointToReturn = Nothing Then Exit Sub
                Dim textBoxValue As String = String.Empty
                If selAlignment IsNot Nothing Then

                    ' GetDistAtPoint measures from the curve start, so the starting station is
                    ' added. For example, a start of 1000 and 250 along gives 1250, shown as
                    ' "12+50.00".
                    textBoxValue = $"{(selAlignment.GetDistAtPoint(pointToReturn) + selAlignment.StartingStation).ToString("00+00.00")}"

                Else
                    textBoxValue = $"({pointToReturn.X.ToString("0.##")}, {pointToReturn.Y.ToString("0.##")}, {pointToReturn.Z.ToString("0.##")})"
                End If
                If clickedButton.Name.ToLower() = Me.ButtonSelectBeginPoint.Name.ToLower() Then
                    ' Setting Text fires TextBoxBeginPoint_TextChanged, which may recompute Tag
                    ' from the station. The next line then stores the exact picked point over it.
                    Me.TextBoxBeginPoint.Text = textBoxValue
                    Me.TextBoxBeginPoint.Tag = pointToReturn
                Else
                    Me.TextBoxEndPoint.Text = textBoxValue
                    Me.TextBoxEndPoint.Tag = pointToReturn
                End If

            End If
        Catch ex As System.Exception
        Finally
            ' Any error during picking is swallowed by the empty Catch, and the host window is
            ' restored either way.
            Me.parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Ties the stripe distance fields to the outside stripe combo, so the distance between stripes
    ''' can only be entered while an outside stripe can be chosen.
    ''' </summary>
    Private Sub LabelOutsideStripe_IsEnabledChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles ComboBoxOutsideStripe.IsEnabledChanged
        If Me.ComboBoxOutsideStripe.IsEnabled Then
            Me.LabelDistance.IsEnabled = True
            Me.TextBoxDistance.IsEnabled = True
        Else
            Me.LabelDistance.IsEnabled = False
            Me.TextBoxDistance.IsEnabled = False
        End If

    End Sub

    Private Sub EnableOutside_CheckedChanged(sender As Object, e As RoutedEventArgs) Handles EnableOutside.Checked, EnableOutside.Unchecked
        If Me.EnableOutside.IsChecked Then
            Me.LabelDistance.IsEnabled = True
            Me.TextBoxDistance.IsEnabled = True
            Me.ButtonOutside.IsEnabled = True
            Me.ComboBoxOutsideStripe.IsEnabled = True
            Me.ComboBoxJustification.IsEnabled = True
        Else
            ' The distance fields are not touched here; disabling the combo raises
            ' LabelOutsideStripe_IsEnabledChanged, which disables them.
            Me.ButtonOutside.IsEnabled = False
            Me.ComboBoxOutsideStripe.IsEnabled = False
            Me.ComboBoxJustification.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Makes the outside marking the same object as the inside one, records it in the outside
    ''' history and selects it. It then enables and checks the outside controls. Nothing happens
    ''' while no inside marking is selected.
    ''' </summary>
    Private Sub UseInsideForOutside()
        Try
            If selectedInsidePM IsNot Nothing Then
                selectedOutsidePM = selectedInsidePM
                settings.AddPavementMarkingHistory(AppSettings.HistoryType.outsidestripe, selectedOutsidePM)
                ' Selecting the marking raises ComboBoxOutsideStripe_SelectionChanged. With
                ' use-inside checked, that handler sets the value back to selectedOutsidePM, which
                ' leaves it unchanged.
                UpdateStripingDropdown(Me.ButtonOutside, selectedOutsidePM)
                Me.ComboBoxOutsideStripe.IsEnabled = True
                Me.EnableOutside.IsChecked = True
            End If

        Catch ex As System.Exception
            MessageBox.Show("Error using inside striping payitem for outside striping: " & ex.Message)
        End Try
    End Sub


    Private Sub UseInside_CheckedChanged(sender As Object, e As RoutedEventArgs) Handles UseInside.Checked, UseInside.Unchecked
        If Me.UseInside.IsChecked Then
            UseInsideForOutside()
        Else
            ' Unchecking use-inside also turns off the outside stripe, which disables its button
            ' and combo. A new outside stripe must then be enabled and chosen explicitly.
            Me.EnableOutside.IsChecked = False
        End If
    End Sub

    ''' <summary>
    ''' Perpendicular mode works from the begin point only. The end point, the end buffer and the
    ''' end point button are disabled, the offset is relabeled as the beginning offset, and the end
    ''' offset field appears.
    ''' </summary>
    Private Sub CheckBoxPerpendicularToggle_CheckedChanged(sender As Object, e As RoutedEventArgs) Handles CheckBoxPerpendicularToggle.Checked, CheckBoxPerpendicularToggle.Unchecked
        If Me.CheckBoxPerpendicularToggle.IsChecked Then
            Me.TextBoxEndPoint.IsEnabled = False
            Me.ButtonSelectEndPoint.IsEnabled = False
            Me.TextBoxEndBuffer.IsEnabled = False
            Me.LableOffset.Content = "Beginning Offset"
            Me.LableEndOffset.Visibility = Windows.Visibility.Visible
            Me.TextBoxEndOffset.IsEnabled = True
            Me.TextBoxEndOffset.Visibility = Windows.Visibility.Visible
        Else
            Me.TextBoxEndPoint.IsEnabled = True
            Me.ButtonSelectEndPoint.IsEnabled = True
            Me.TextBoxEndBuffer.IsEnabled = True
            Me.LableOffset.Content = "Offset"
            Me.LableEndOffset.Visibility = Windows.Visibility.Hidden
            Me.TextBoxEndOffset.IsEnabled = False
            Me.TextBoxEndOffset.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Builds a DrawPavmentMarkings from the panel and calls PlaceStriping. CDbl throws on empty or
    ''' non-numeric text in the offset, buffer, distance or end offset boxes, and that error is
    ''' shown in a message box. Finally restores the window and calls CleanUpDoc in every case,
    ''' including the early Returns.
    ''' </summary>
    Private Sub ButtonDrawStripes_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDrawStripes.Click
        Try
            Me.parentWindow.Hide()
            ' Begin and end points come from the text box Tags, not their Text. They must have
            ' been set by a pick, by LoadAlignment or by the TextChanged handlers.
            Dim stripingDraw As New TalvoVioCore.DrawPavmentMarkings(curveEntity, CDbl(Me.TextBoxOffset.Text)) With {.ActualStartingPoint = CType(Me.TextBoxBeginPoint.Tag, Point3d), .ActualEndingPoint = CType(Me.TextBoxEndPoint.Tag, Point3d)}
            ' An empty buffer box means no buffer; e.g. a blank begin buffer and an end buffer of
            ' 5 give buffers of 0 and 5.
            If String.IsNullOrEmpty(Me.TextBoxBeginBuffer.Text) Then
                stripingDraw.StartingPointBufferDistance = 0
            Else
                stripingDraw.StartingPointBufferDistance = CDbl(Me.TextBoxBeginBuffer.Text)
            End If
            If String.IsNullOrEmpty(Me.TextBoxEndBuffer.Text) Then
                stripingDraw.EndingPointBufferDistance = 0
            Else
                stripingDraw.EndingPointBufferDistance = CDbl(Me.TextBoxEndBuffer.Text)
            End If
            ' The combo box selections are re-read here, so what is drawn matches what the
            ' drop-downs show, overriding any value set earlier.
            selectedInsidePM = CType(Me.ComboBoxInsideStripe.SelectedValue, PavementMarking)
            selectedOutsidePM = CType(Me.ComboBoxOutsideStripe.SelectedValue, PavementMarking)
            If selectedInsidePM IsNot Nothing Then
                stripingDraw.InsidePavementMarking = selectedInsidePM
                ' The one alignment combo sets AlignmentName on both markings, and "none" in any
                ' casing stores an empty name. The name is written into the marking object itself,
                ' which can be shared between inside and outside.
                Dim alignName As String = CType(Me.ComboBoxAlign.SelectedValue, String)
                If alignName.ToLower <> "none" Then
                    stripingDraw.InsidePavementMarking.PavementPayItem.Attributes.AlignmentName = alignName
                Else
                    stripingDraw.InsidePavementMarking.PavementPayItem.Attributes.AlignmentName = ""
                End If

            Else
                MessageBox.Show("No payitem selected for Inside Stripe.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If

            ' An outside stripe is drawn only while its combo is enabled, which follows
            ' EnableOutside. When the combo is disabled, any outside marking is cleared.
            If Me.ComboBoxOutsideStripe.IsEnabled Then

                If selectedOutsidePM IsNot Nothing Then
                    stripingDraw.OutsidePavementMarking = selectedOutsidePM
                    Dim outName As String = CType(Me.ComboBoxAlign.SelectedValue, String)
                    If outName.ToLower <> "none" Then
                        stripingDraw.OutsidePavementMarking.PavementPayItem.Attributes.AlignmentName = outName
                    Else
                        stripingDraw.OutsidePavementMarking.PavementPayItem.Attributes.AlignmentName = ""
                    End If
                End If
            Else
                stripingDraw.OutsidePavementMarking = Nothing
            End If
            If Me.ComboBoxJustification.IsEnabled Then
                ' The zero-based position in the justification list is passed as is, so the order
                ' of its items fixes the value sent. When the box is disabled, 1 is passed
                ' instead.
                stripingDraw.Justification = Me.ComboBoxJustification.SelectedIndex
            Else
                stripingDraw.Justification = 1
            End If

            ' This check comes after the earlier parsing, so a bad number in the offset box is
            ' reported before a missing reference entity.
            If curveEntity Is Nothing Then
                MessageBox.Show("No reference entity selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            Else
                ' A blank distance leaves DistanceBetweenStripes at whatever value
                ' DrawPavmentMarkings starts with.
                If Me.TextBoxDistance.Text IsNot String.Empty Then
                    stripingDraw.DistanceBetweenStripes = CDbl(Me.TextBoxDistance.Text)
                End If
            End If

            stripingDraw.Offset = CDbl(Me.TextBoxOffset.Text)
            ' An ending offset is sent only in perpendicular mode; otherwise it is forced to 0.
            If Me.CheckBoxPerpendicularToggle.IsChecked Then
                stripingDraw.DrawPerpendicular = True
                If Me.TextBoxEndOffset.Text IsNot String.Empty Then
                    stripingDraw.EndingOffset = CDbl(Me.TextBoxEndOffset.Text)
                End If
            Else
                stripingDraw.DrawPerpendicular = False
                stripingDraw.EndingOffset = 0
            End If

            stripingDraw.PlaceStriping()
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        Finally
            Me.parentWindow.Show()
            settings.CleanUpDoc()
        End Try
    End Sub
    ''' <summary>
    ''' Turns a typed station back into a drawing point. The plus sign is removed, the text parsed,
    ''' and the starting station subtracted to get the distance along the alignment, e.g. 12+50.00
    ''' with a start of 1000 gives 1250 - 1000 = 250. If the text is not numeric or selAlignment is
    ''' Nothing, the call throws, the error is ignored, and the previous Tag stays.
    ''' </summary>
    Private Sub TextBoxBeginPoint_TextChanged(sender As Object, e As EventArgs) Handles TextBoxBeginPoint.TextChanged
        Try

            Dim station As Double = CDbl(Me.TextBoxBeginPoint.Text.Replace("+", "")) - selAlignment.StartingStation
            ' Calculate the 3D point at the specified station
            Dim pointAtStation As Point3d = CType(selAlignment, Autodesk.AutoCAD.DatabaseServices.Curve).GetPointAtDist(station)
            Me.TextBoxBeginPoint.Tag = pointAtStation
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors TextBoxBeginPoint_TextChanged for the end point.
    ''' </summary>
    Private Sub TextBoxEndPoint_TextChanged(sender As Object, e As EventArgs) Handles TextBoxEndPoint.TextChanged
        Try

            Dim station As Double = CDbl(Me.TextBoxEndPoint.Text.Replace("+", "")) - selAlignment.StartingStation
            ' Calculate the 3D point at the specified station
            Dim pointAtStation As Point3d = CType(selAlignment, Autodesk.AutoCAD.DatabaseServices.Curve).GetPointAtDist(station)
            Me.TextBoxEndPoint.Tag = pointAtStation
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Binds the inside or outside stripe combo to its history list; the list is chosen by whether
    ''' the button name contains "inside". ItemsSource is cleared before Items.Clear because WPF
    ''' refuses to clear Items while ItemsSource is set. Rebinding picks up history entries added
    ''' since the last load.
    ''' </summary>
    Private Sub LoadStripingDropdown(stripeButton As Button)
        Try
            If stripeButton.Name.ToLower().Contains("inside") Then
                Me.ComboBoxInsideStripe.ItemsSource = Nothing
                Me.ComboBoxInsideStripe.Items.Clear()
                Me.ComboBoxInsideStripe.ItemsSource = settings.settings.InsideStripePayItemHistory
                Me.ComboBoxInsideStripe.DisplayMemberPath = "PayitemDisplay"

            Else
                Me.ComboBoxOutsideStripe.ItemsSource = Nothing
                Me.ComboBoxOutsideStripe.Items.Clear()
                Me.ComboBoxOutsideStripe.ItemsSource = settings.settings.OutsideStripePayItemHistory
                Me.ComboBoxOutsideStripe.DisplayMemberPath = "PayitemDisplay"

            End If
        Catch
            MessageBox.Show("Could not load striping", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Rebinds the combo so a just-added history entry is present, then selects the item that
    ''' Equals the given marking. If several items match, the last one wins.
    ''' </summary>
    Private Sub UpdateStripingDropdown(stripeButton As Button, selectedPM As PavementMarking)
        LoadStripingDropdown(stripeButton)
        If stripeButton.Name.ToLower().Contains("inside") Then
            For Each pm As PavementMarking In Me.ComboBoxInsideStripe.Items
                If pm.Equals(selectedPM) Then
                    Me.ComboBoxInsideStripe.SelectedValue = pm
                End If
            Next
        Else
            For Each pm As PavementMarking In Me.ComboBoxOutsideStripe.Items
                If pm.Equals(selectedPM) Then
                    Me.ComboBoxOutsideStripe.SelectedValue = pm
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the alignment combo with the drawing's alignment names. It runs on load and from the
    ''' refresh button; VB lets this parameterless method ignore the Click parameters. The current
    ''' alignment is reselected by a case-insensitive name match, and with no alignment the first
    ''' entry is selected.
    ''' </summary>
    Private Sub LoadAlignmentNamesDropdown() Handles ButtonRefreshAlign.Click
        Try
            Me.ComboBoxAlign.ItemsSource = Nothing
            Me.ComboBoxAlign.Items.Clear()

            Me.ComboBoxAlign.ItemsSource = Utilities.GetListOfAlignmentNames()
            If selAlignment IsNot Nothing Then
                For Each alignName As String In Me.ComboBoxAlign.Items
                    If alignName.ToLower = CType(selAlignment, Autodesk.Civil.DatabaseServices.Entity).Name.ToLower Then
                        Me.ComboBoxAlign.SelectedItem = alignName
                    End If
                Next
            Else
                Me.ComboBoxAlign.SelectedIndex = 0
            End If
        Catch
            MessageBox.Show("Could not load alignment names", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps selectedInsidePM in step with the drop-down. When the outside stripe mirrors the
    ''' inside one, the change is pushed to it as well.
    ''' </summary>
    Private Sub ComboBoxInsideStripe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxInsideStripe.SelectionChanged
        selectedInsidePM = DirectCast(Me.ComboBoxInsideStripe.SelectedValue, PavementMarking)
        If Me.UseInside.IsChecked Then
            UseInsideForOutside()
        End If

    End Sub

    ''' <summary>
    ''' While use-inside is checked, the outside combo is held on the inside marking, and any other
    ''' pick is reset to selectedOutsidePM. Setting the same value again raises no further change,
    ''' so this does not loop.
    ''' </summary>
    Private Sub ComboBoxOutsideStripe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxOutsideStripe.SelectionChanged
        If Me.UseInside.IsChecked Then
            Me.ComboBoxOutsideStripe.SelectedValue = selectedOutsidePM
        Else
            selectedOutsidePM = DirectCast(Me.ComboBoxOutsideStripe.SelectedValue, PavementMarking)
        End If
    End Sub

End Class
