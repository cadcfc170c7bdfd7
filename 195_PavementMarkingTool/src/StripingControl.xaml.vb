' Collects the inputs for placing pavement striping along a reference curve in the active drawing
' and hands them to DrawPavmentMarkings. The constructors can preload inside and outside pay
' items. Each one is recorded in the marking tool's history and selected in its dropdown, and an
' alignment name on the inside item makes that alignment the reference curve. The reference curve
' is held in curveEntity, and also in selAlignment when it is an alignment; it stays highlighted
' until StripingControl_Clear or a new selection unhighlights and disposes it. The begin and end
' text boxes show stations or coordinates, while their Tag holds the Point3d actually passed to
' the drawing class. The UseInside checkbox copies the inside marking into the outside slot and
' blocks picking a separate outside item.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports TalvoVio

Public Class StripingControl

    ''' <summary>
    ''' Captured in the Loaded handler. Handlers hide it while the user picks in the drawing and
    ''' show it again in their Finally blocks, so they depend on Loaded having run first.
    ''' </summary>
    Dim parentWindow As System.Windows.Window = Nothing
    Dim ent As Autodesk.AutoCAD.DatabaseServices.Entity = Nothing
    ''' <summary>
    ''' The current reference curve; Nothing means no reference is selected. It is highlighted while
    ''' held and is unhighlighted and disposed when cleared or replaced.
    ''' </summary>
    Dim curveEntity As Autodesk.AutoCAD.DatabaseServices.Curve = Nothing
    ''' <summary>
    ''' Refers to the same object as curveEntity when the reference is an alignment, otherwise
    ''' Nothing. It decides whether positions are shown as stations or as coordinates.
    ''' </summary>
    Dim selAlignment As Autodesk.Civil.DatabaseServices.Alignment = Nothing
    ''' <summary>
    ''' With UseInside checked, this and selectedOutsidePM refer to the same PavementMarking
    ''' instance.
    ''' </summary>
    Dim selectedInsidePM As PavementMarking = Nothing
    Dim selectedOutsidePM As PavementMarking = Nothing


    ''' <summary>
    ''' Binds both dropdowns to their history lists without selecting anything; the outside controls
    ''' keep their designer state.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Load striping dropdown
        LoadStripingDropdown(ButtonInside)
        LoadStripingDropdown(ButtonOutside)

    End Sub

    ''' <summary>
    ''' The single pay item becomes the inside marking, and the outside controls are enabled so an
    ''' outside item can still be chosen, without checking EnableOutside.
    ''' </summary>
    Public Sub New(pi As PayItemDataBase.Payitem)
        ' This call is required by the designer.
        InitializeComponent()

        Dim pm As New PavementMarking(pi)
        MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.insidestripe, pm)
        UpdateStripingDropdown(ButtonInside, pm)
        selectedInsidePM = pm

        ' Runs before Loaded, so parentWindow is still Nothing here; LoadAlignment does not use
        ' it. Because selAlignment is set now, LoadAlignmentNamesDropdown at Loaded selects this
        ' alignment's name.
        LoadAlignment(pm)

        ButtonOutside.IsEnabled = True
        ComboBoxOutsideStripe.IsEnabled = True
        ComboBoxJustification.IsEnabled = True


    End Sub

    ''' <summary>
    ''' Preloads both markings. Setting EnableOutside.IsChecked also raises its Checked handler,
    ''' which enables the same controls again.
    ''' </summary>
    Public Sub New(pi As PayItemDataBase.Payitem, pi2 As PayItemDataBase.Payitem)
        ' This call is required by the designer.
        InitializeComponent()

        Dim pm As New PavementMarking(pi)
        MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.insidestripe, pm)
        UpdateStripingDropdown(ButtonInside, pm)
        selectedInsidePM = pm

        LoadAlignment(pm)

        ButtonOutside.IsEnabled = True
        LabelDistance.IsEnabled = True
        TextBoxDistance.IsEnabled = True
        ComboBoxOutsideStripe.IsEnabled = True
        TextBoxEndOffset.IsEnabled = True
        EnableOutside.IsChecked = True
        ComboBoxJustification.IsEnabled = True

        ' Reusing pm is fine because the inside instance is already held in selectedInsidePM.
        pm = New PavementMarking(pi2)
        MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.outsidestripe, pm)
        UpdateStripingDropdown(ButtonOutside, pm)
        selectedOutsidePM = pm

    End Sub

    ''' <summary>
    ''' Acts only when the pay item carries a non-empty alignment name. Any failure is reported and
    ''' leads to a full clear; for example, if the lookup yields Nothing, the Highlight call throws
    ''' and ends up in the Catch.
    ''' </summary>
    Public Sub LoadAlignment(pm As PavementMarking)

        Dim msg As String = String.Empty
        Dim aligniment As Autodesk.Civil.DatabaseServices.Alignment = Nothing


        Try
            'Check if the payitem has a alignment tied to it
            If pm.PavementPayItem.Attributes.AlignmentName <> "" Then
                'Get the ID of the alignment
                aligniment = Utilities.GetAlignmentByName(pm.PavementPayItem.Attributes.AlignmentName)
                selAlignment = aligniment
                ' Both fields now point to the alignment, so a later clear disposes it through
                ' curveEntity.
                curveEntity = selAlignment
                curveEntity.Highlight()

                LabelSelectedEntity.Content = aligniment.Name
                ' "00+00.00" puts a literal plus before the last two integer digits, so a station
                ' of 1234.5 shows as "12+34.50". The TextChanged handlers strip the plus to read it
                ' back.
                TextBoxBeginPoint.Text = String.Format("{0}", selAlignment.StartingStation.ToString("00+00.00"))
                ' Setting Text above already fired TextChanged, which set Tag to the point at
                ' distance 0 (start station minus start station). This line then replaces it with
                ' StartPoint.
                TextBoxBeginPoint.Tag = curveEntity.StartPoint
                TextBoxEndPoint.Text = String.Format("{0}", selAlignment.EndingStation.ToString("00+00.00"))
                TextBoxEndPoint.Tag = curveEntity.EndPoint

            End If
        Catch ex As Exception
            MessageBox.Show("Unable to load alignment from Entity Manager. - Error - " & ex.Message)
            StripingControl_Clear()
        End Try


    End Sub

    ''' <summary>
    ''' The end offset controls stay hidden until perpendicular mode is turned on.
    ''' </summary>
    Private Sub StripingControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        parentWindow = System.Windows.Window.GetWindow(Me)
        LableEndOffset.Visibility = System.Windows.Visibility.Hidden
        TextBoxEndOffset.Visibility = System.Windows.Visibility.Hidden
        LoadAlignmentNamesDropdown()
    End Sub

    ''' <summary>
    ''' Releases the highlighted reference curve when the control leaves the visual tree.
    ''' </summary>
    Private Sub StripingControl_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Unloaded
        MarkingToolWindow.CleanUpDoc()
        StripingControl_Clear()
    End Sub

    ''' <summary>
    ''' The block is guarded on curveEntity, so a repeated call only does the document cleanup and
    ''' the redraw. UpdateScreen makes the removed highlight visible right away.
    ''' </summary>
    Public Sub StripingControl_Clear()
        If Not curveEntity Is Nothing Then
            LabelSelectedEntity.Content = ""
            TextBoxBeginPoint.Text = ""
            TextBoxEndPoint.Text = ""
            TextBoxBeginBuffer.Text = ""
            TextBoxEndBuffer.Text = ""
            curveEntity.Unhighlight()
            curveEntity.Dispose()
            curveEntity = Nothing
            selAlignment = Nothing
        End If

        MarkingToolWindow.CleanUpDoc()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.UpdateScreen()

    End Sub

    ''' <summary>
    ''' Shared by both pay-item buttons; a case-insensitive name comparison tells which slot to
    ''' fill.
    ''' </summary>
    Private Sub ButtonsSelectPayItem_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonInside.Click, ButtonOutside.Click

        Try

            Dim btn As Button = TryCast(sender, Button)

            If Not btn Is Nothing AndAlso (btn.Name.ToLower = ButtonInside.Name.ToLower Or btn.Name.ToLower = ButtonOutside.Name.ToLower) Then
                Dim pidb As New PayItemDatabaseWindow


                ' Checked before the dialog opens so the user is not sent through a selection that
                ' would be refused anyway.
                If (UseInside.IsChecked And btn.Name.ToLower = ButtonOutside.Name.ToLower) Then
                    MessageBox.Show("You have use inside stripe for outside stripe selected.  Please uncheck the checkbox to select a different stripe.", "Cannot Select Outside Stripe", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.None)
                    Return
                End If


                If pidb.DontShow = True Then
                    Return
                End If

                pidb.ShowDialog()

                ' If the dialog leaves SelectedPayItem2 as Nothing, neither marking changes.
                If Not pidb.SelectedPayItem2 Is Nothing Then

                    If btn.Name.ToLower = ButtonInside.Name.ToLower Then
                        ' The marking is added to history before UpdateStripingDropdown runs,
                        ' because that method rebinds to the history list and selects the entry
                        ' equal to pm. Without the history entry nothing would be selected.
                        Dim pm = New PavementMarking(pidb.SelectedPayItem2)
                        MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.insidestripe, pm)
                        UpdateStripingDropdown(ButtonInside, pm)
                        selectedInsidePM = pm

                        ' Keeps the mirrored outside slot in step with the newly chosen inside
                        ' marking.
                        If UseInside.IsChecked Then
                            UseInsideForOutside()
                        End If
                    Else

                        If UseInside.IsChecked Then
                            MessageBox.Show("You have use inside stripe for outside stripe selected.  Please uncheck the checkbox to select a different stripe.", "Cannot Select Outside Stripe", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.None)
                            Return
                        End If

                        Dim pm = New PavementMarking(pidb.SelectedPayItem2)
                        MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.outsidestripe, pm)
                        UpdateStripingDropdown(ButtonOutside, pm)
                        selectedOutsidePM = pm
                        ' Enabling the combo raises its IsEnabledChanged handler, which also
                        ' enables the distance label and text box.
                        ComboBoxOutsideStripe.IsEnabled = True

                    End If

                End If

            End If


        Catch ex As Exception
            MessageBox.Show("Error retrieving payitem database: " & ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Drops any previous reference first so only one curve is highlighted. It then prompts for a
    ''' curve inside a document lock and transaction, and fills the begin and end boxes from the
    ''' curve.
    ''' </summary>
    Private Sub ButtonSelectEntity_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonSelectEntity.Click

        ' display the selection window
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Try
            MarkingToolWindow.CleanUpDoc()

            If Not curveEntity Is Nothing Then

                LabelSelectedEntity.Content = ""
                TextBoxBeginPoint.Text = ""
                TextBoxEndPoint.Text = ""
                TextBoxBeginBuffer.Text = ""
                TextBoxEndBuffer.Text = ""
                curveEntity.Unhighlight()
                curveEntity.Dispose()
                curveEntity = Nothing
                selAlignment = Nothing
            End If

            Using doclock As DocumentLock = doc.LockDocument()

                Using trans As Transaction = db.TransactionManager.StartTransaction

                    ' Hidden so the user can pick in the drawing; the Finally block shows it again
                    ' even after an error.
                    parentWindow.Hide()

                    'Following is a getEntity from TalvoVio they return a custom object of SelectedEntity which has ".SelectedObject". It is an Autodesk.AutoCAD.DatabaseServices.Entity
                    Dim promptMsg As String = "Select an object"
                    Dim selObj As SelectedEntity = PromptForEntityEndingEventHandler.GetEntity(doc, trans, promptMsg)

                    ' See if an object was selected.
                    Dim selectedEntity As Curve = DirectCast(selObj.SelectedObject, Curve)

                    'First step is to make sure that an Entity was selected and not something random like Civil View etc.
                    If Not selectedEntity Is Nothing Then
                        ' TryCast gives Nothing for curves that are not alignments, so those fall
                        ' back to coordinate display.
                        selAlignment = TryCast(selectedEntity, Alignment)
                        'Check if the entity is external or in the current drawing.  If it is external, add its object Id to the external collection.
                        If selObj.Remove = True Then
                            MarkingToolWindow.ExternalCollection.Add(selectedEntity.Id)
                        End If

                        curveEntity = CType(selectedEntity, Curve)
                        ed.WriteMessage(vbCrLf & "Selected " & selObj.Message & vbCrLf)
                        curveEntity.Highlight()
                        LabelSelectedEntity.Content = selObj.Message

                        ' As in LoadAlignment, each Text assignment fires TextChanged before the
                        ' Tag line. In the coordinate branch selAlignment is Nothing, so the
                        ' handler's Try swallows the failure and only the explicit Tag assignment
                        ' counts.
                        If Not selAlignment Is Nothing Then
                            TextBoxBeginPoint.Text = String.Format("{0}", selAlignment.StartingStation.ToString("00+00.00"))
                            TextBoxBeginPoint.Tag = curveEntity.StartPoint
                            TextBoxEndPoint.Text = String.Format("{0}", selAlignment.EndingStation.ToString("00+00.00"))
                            TextBoxEndPoint.Tag = curveEntity.EndPoint
                        Else

                            ' "0.##" keeps at most two decimals and drops trailing zeros, so 12.50
                            ' shows as "12.5" and 3 as "3".
                            TextBoxBeginPoint.Text = String.Format("({0}, {1}, {2})",
                                              curveEntity.StartPoint.X.ToString("0.##"),
                                              curveEntity.StartPoint.Y.ToString("0.##"),
                                              curveEntity.StartPoint.Z.ToString("0.##"))
                            TextBoxBeginPoint.Tag = curveEntity.StartPoint
                            TextBoxEndPoint.Text = String.Format("({0}, {1}, {2})",
                                              curveEntity.EndPoint.X.ToString("0.##"),
                                              curveEntity.EndPoint.Y.ToString("0.##"),
                                              curveEntity.EndPoint.Z.ToString("0.##"))
                            TextBoxEndPoint.Tag = curveEntity.EndPoint
                        End If
                    Else
                        ed.WriteMessage(vbCrLf & "No entity selected, or selected entity could not be processed." & vbCrLf)
                    End If

                    trans.Commit()

                End Using 'Transaction manager

            End Using 'Document lock

        Catch ex As System.Exception
            ed.WriteMessage("Could not select a reference entity.  - " & ex.Message)
            If Not ent Is Nothing Then
                ent.Unhighlight()
            End If

        Finally

            parentWindow.Show()

        End Try

    End Sub


    ''' <summary>
    ''' Shared by the begin and end pick buttons. The picked point is taken on curveEntity, shown as
    ''' a station or as coordinates, and stored exactly in the matching box's Tag. Exit Sub inside
    ''' the Try still runs the Finally, so the window always reappears.
    ''' </summary>
    Private Sub ButtonsSelectBeginAndEndPoints_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonSelectBeginPoint.Click, ButtonSelectEndPoint.Click

        Try

            parentWindow.Hide()

            Dim btn As Button = TryCast(sender, Button)
            If Not btn Is Nothing AndAlso (btn.Name.ToLower = ButtonSelectBeginPoint.Name.ToLower Or btn.Name.ToLower = ButtonSelectEndPoint.Name.ToLower) Then
                Dim ptMon As New PointMonitorEventHandlers
                Dim closestPt As Point3d = ptMon.GetPointOnCurve(Me.curveEntity)
                If closestPt = Nothing Then Exit Sub
                Dim txtPoint As String = String.Empty

                If Not selAlignment Is Nothing Then
                    ' Station is the distance along the alignment plus its starting station, the
                    ' inverse of the TextChanged handlers. A point 250 along an alignment starting
                    ' at 1000 shows as "12+50.00".
                    txtPoint = String.Format("{0}", (selAlignment.GetDistAtPoint(closestPt) + selAlignment.StartingStation).ToString("00+00.00"))

                Else
                    txtPoint = String.Format("({0}, {1}, {2})",
                                              closestPt.X.ToString("0.##"),
                                              closestPt.Y.ToString("0.##"),
                                              closestPt.Z.ToString("0.##"))
                End If

                ' Only the box that belongs to the pressed button is updated; the other keeps its
                ' value.
                If btn.Name.ToLower = ButtonSelectBeginPoint.Name.ToLower Then
                    TextBoxBeginPoint.Text = txtPoint
                    TextBoxBeginPoint.Tag = closestPt
                Else
                    TextBoxEndPoint.Text = txtPoint
                    TextBoxEndPoint.Tag = closestPt
                End If

            End If
        Catch ex As System.Exception
        Finally
            parentWindow.Show()
        End Try
    End Sub

    ''' <summary>
    ''' Ties the distance-between-stripes inputs to whether an outside stripe can be chosen.
    ''' </summary>
    Private Sub LabelOutsideStripe_IsEnabledChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles ComboBoxOutsideStripe.IsEnabledChanged
        If ComboBoxOutsideStripe.IsEnabled Then
            LabelDistance.IsEnabled = True
            TextBoxDistance.IsEnabled = True
        Else
            LabelDistance.IsEnabled = False
            TextBoxDistance.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' When unchecked, the distance inputs are not disabled here directly. Disabling
    ''' ComboBoxOutsideStripe raises its IsEnabledChanged handler, which disables them.
    ''' </summary>
    Private Sub EnableOutside_CheckedChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles EnableOutside.Checked, EnableOutside.Unchecked
        If EnableOutside.IsChecked Then
            LabelDistance.IsEnabled = True
            TextBoxDistance.IsEnabled = True
            ButtonOutside.IsEnabled = True
            ComboBoxOutsideStripe.IsEnabled = True
            ComboBoxJustification.IsEnabled = True
        Else
            ButtonOutside.IsEnabled = False
            ComboBoxOutsideStripe.IsEnabled = False
            ComboBoxJustification.IsEnabled = False
        End If
    End Sub

    ''' <summary>
    ''' Puts the inside marking instance into the outside slot, records it as outside history, and
    ''' turns on the outside controls. It does nothing when no inside marking is selected.
    ''' </summary>
    Private Sub UseInsideForOutside()
        Try
            If Not selectedInsidePM Is Nothing Then

                ' Selecting this same instance in the outside combo raises its SelectionChanged
                ' handler. With UseInside checked, that handler writes back the same value, so the
                ' selection settles.
                selectedOutsidePM = selectedInsidePM
                MarkingToolWindow.AddPavementMarkingHistory(AppSettings.HistoryType.outsidestripe, selectedOutsidePM)
                UpdateStripingDropdown(ButtonOutside, selectedOutsidePM)
                ComboBoxOutsideStripe.IsEnabled = True
                EnableOutside.IsChecked = True


            End If

        Catch ex As Exception
            MessageBox.Show("Error using inside striping payitem for outside striping: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unchecking also turns off EnableOutside. The mirrored marking stays in selectedOutsidePM,
    ''' but drawing ignores it because the outside combo is then disabled.
    ''' </summary>
    Private Sub UseInside_CheckedChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles UseInside.Checked, UseInside.Unchecked

        If UseInside.IsChecked Then
            UseInsideForOutside()
        Else
            EnableOutside.IsChecked = False

        End If
    End Sub

    ''' <summary>
    ''' In perpendicular mode the end point and end buffer are not used and an ending offset takes
    ''' their place, so the offset label is renamed to "Beginning Offset".
    ''' </summary>
    Private Sub CheckBoxPerpendicularToggle_CheckedChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles CheckBoxPerpendicularToggle.Checked, CheckBoxPerpendicularToggle.Unchecked
        If CheckBoxPerpendicularToggle.IsChecked Then
            TextBoxEndPoint.IsEnabled = False
            ButtonSelectEndPoint.IsEnabled = False
            TextBoxEndBuffer.IsEnabled = False
            LableOffset.Content = "Beginning Offset"
            LableEndOffset.Visibility = System.Windows.Visibility.Visible
            TextBoxEndOffset.IsEnabled = True
            TextBoxEndOffset.Visibility = System.Windows.Visibility.Visible
        Else
            TextBoxEndPoint.IsEnabled = True
            ButtonSelectEndPoint.IsEnabled = True
            TextBoxEndBuffer.IsEnabled = True
            LableOffset.Content = "Offset"
            LableEndOffset.Visibility = System.Windows.Visibility.Hidden
            TextBoxEndOffset.IsEnabled = False
            TextBoxEndOffset.Visibility = System.Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Builds a DrawPavmentMarkings from the reference curve and the inputs, then places the
    ''' striping. Text that CDbl cannot convert throws and is shown by the Catch. The Finally
    ''' restores the window and cleans up the document, including after the early Returns.
    ''' </summary>
    Private Sub ButtonDrawStripes_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles ButtonDrawStripes.Click
        Try
            parentWindow.Hide()

            Dim drawClass As New DrawPavmentMarkings(curveEntity, CDbl(TextBoxOffset.Text))
            drawClass.ActualStartingPoint = CType(TextBoxBeginPoint.Tag, Point3d)
            drawClass.ActualEndingPoint = CType(TextBoxEndPoint.Tag, Point3d)


            ' An empty buffer counts as 0; any other text must be numeric.
            If String.IsNullOrEmpty(TextBoxBeginBuffer.Text) Then
                drawClass.StartingPointBufferDistance = 0
            Else
                drawClass.StartingPointBufferDistance = CDbl(TextBoxBeginBuffer.Text)
            End If

            If String.IsNullOrEmpty(TextBoxEndBuffer.Text) Then
                drawClass.EndingPointBufferDistance = 0
            Else
                drawClass.EndingPointBufferDistance = CDbl(TextBoxEndBuffer.Text)
            End If


            'Set Outside Stripe
            selectedInsidePM = DirectCast(ComboBoxInsideStripe.SelectedValue, PavementMarking)
            selectedOutsidePM = DirectCast(ComboBoxOutsideStripe.SelectedValue, PavementMarking)

            If Not selectedInsidePM Is Nothing Then
                drawClass.InsidePavementMarking = selectedInsidePM

                ' The name chosen in ComboBoxAlign is written into the marking's pay item
                ' attributes. "none", in any letter case, stores an empty name instead.
                Dim alignments = CStr(ComboBoxAlign.SelectedValue)
                If alignments.ToLower <> "none" Then
                    drawClass.InsidePavementMarking.PavementPayItem.Attributes.AlignmentName = alignments
                Else
                    drawClass.InsidePavementMarking.PavementPayItem.Attributes.AlignmentName = ""
                End If


            Else
                MessageBox.Show("No payitem selected for Inside Stripe.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If

            'Outside stripe
            If ComboBoxOutsideStripe.IsEnabled Then
                If Not selectedOutsidePM Is Nothing Then
                    drawClass.OutsidePavementMarking = selectedOutsidePM
                    Dim alignments = CStr(ComboBoxAlign.SelectedValue)
                    If alignments.ToLower <> "none" Then
                        drawClass.OutsidePavementMarking.PavementPayItem.Attributes.AlignmentName = alignments
                    Else
                        drawClass.OutsidePavementMarking.PavementPayItem.Attributes.AlignmentName = ""
                    End If

                End If
            Else
                drawClass.OutsidePavementMarking = Nothing
            End If


            'Set Justification
            If ComboBoxJustification.IsEnabled Then
                drawClass.Justification = ComboBoxJustification.SelectedIndex

            Else
                drawClass.Justification = 1
            End If

            'Check for selected entity
            If curveEntity Is Nothing Then
                MessageBox.Show("No reference entity selected.", "Incorrect Value", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.None)
                Return
            End If

            'Set distance (optional)
            If Not TextBoxDistance.Text Is String.Empty Then
                drawClass.DistanceBetweenStripes = CDbl(TextBoxDistance.Text)
            End If

            'Set Offset (optional)
            drawClass.Offset = CDbl(TextBoxOffset.Text)

            ' The ending offset is used only in perpendicular mode; otherwise it is forced to 0.
            If CheckBoxPerpendicularToggle.IsChecked = True Then
                drawClass.DrawPerpendicular = True
                If Not TextBoxEndOffset.Text Is String.Empty Then
                    drawClass.EndingOffset = CDbl(TextBoxEndOffset.Text)
                End If

            Else
                drawClass.DrawPerpendicular = False
                drawClass.EndingOffset = 0
            End If

            drawClass.PlaceStriping()

        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            parentWindow.Show()
            MarkingToolWindow.CleanUpDoc()
        End Try

    End Sub

    ''' <summary>
    ''' Turns a typed station back into a point, the inverse of the display format. "12+50.00"
    ''' becomes 1250; minus a starting station of 1000 that gives a distance of 250, whose point
    ''' goes into Tag. Coordinate text or a missing alignment throws before the assignment, so Tag
    ''' keeps its previous value.
    ''' </summary>
    Private Sub TextBoxBeginPoint_TextChanged(sender As Object, e As System.EventArgs) Handles TextBoxBeginPoint.TextChanged
        Try
            Dim begPoint As Double = CDbl(TextBoxBeginPoint.Text.Replace("+", "")) - selAlignment.StartingStation
            Dim pt As Point3d = selAlignment.GetPointAtDist(begPoint)

            TextBoxBeginPoint.Tag = pt
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same conversion as the begin box, applied to the end station.
    ''' </summary>
    Private Sub TextBoxEndPoint_TextChanged(sender As Object, e As System.EventArgs) Handles TextBoxEndPoint.TextChanged
        Try
            Dim endPoint As Double = CDbl(TextBoxEndPoint.Text.Replace("+", "")) - selAlignment.StartingStation
            Dim pt As Point3d = selAlignment.GetPointAtDist(endPoint)
            TextBoxEndPoint.Tag = pt

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Chooses the combo by whether the button's name contains "inside". ItemsSource is reset to
    ''' Nothing before Items.Clear because WPF does not allow clearing Items while ItemsSource is in
    ''' use. Rebinding then picks up entries added to history since the last load.
    ''' </summary>
    Private Sub LoadStripingDropdown(button As Button)
        Try
            If button.Name.ToLower.Contains("inside") Then

                'First remove the source, then clear the items
                ComboBoxInsideStripe.ItemsSource = Nothing
                ComboBoxInsideStripe.Items.Clear()
                'Setting new source
                ComboBoxInsideStripe.ItemsSource = MarkingToolWindow.settings.InsideStripePayItemHistory
                ComboBoxInsideStripe.DisplayMemberPath = "PayitemDisplay"
            Else

                ComboBoxOutsideStripe.ItemsSource = Nothing
                ComboBoxOutsideStripe.Items.Clear()
                ComboBoxOutsideStripe.ItemsSource = MarkingToolWindow.settings.OutsideStripePayItemHistory
                ComboBoxOutsideStripe.DisplayMemberPath = "PayitemDisplay"
            End If

        Catch ex As Exception
            MessageBox.Show("Could not load striping", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Rebinds the combo, then selects the history entry that Equals selectedPM; if several match,
    ''' the last one wins. Changing the selection raises the combo's SelectionChanged handler, which
    ''' updates the selected marking field.
    ''' </summary>
    Private Sub UpdateStripingDropdown(button As Button, selectedPM As PavementMarking)
        LoadStripingDropdown(button)

        If button.Name.ToLower.Contains("inside") Then
            For Each pm As PavementMarking In ComboBoxInsideStripe.Items
                If pm.Equals(selectedPM) Then
                    ComboBoxInsideStripe.SelectedValue = pm
                End If

            Next
        Else
            For Each pm As PavementMarking In ComboBoxOutsideStripe.Items
                If pm.Equals(selectedPM) Then
                    ComboBoxOutsideStripe.SelectedValue = pm
                End If

            Next
        End If


    End Sub

    ''' <summary>
    ''' Also handles the refresh button. With no alignment held, the first entry is selected.
    ''' Otherwise the entry matching the alignment's name, ignoring case, is selected, and if none
    ''' matches the combo is left without a selection.
    ''' </summary>
    Private Sub LoadAlignmentNamesDropdown() Handles ButtonRefreshAlign.Click
        Try
            ComboBoxAlign.ItemsSource = Nothing
            ComboBoxAlign.Items.Clear()
            ComboBoxAlign.ItemsSource = Utilities.GetListOfAlignmentNames()
            If Not selAlignment Is Nothing Then
                For Each s In ComboBoxAlign.Items
                    Dim text As String = CStr(s)
                    If text.ToLower = selAlignment.Name.ToLower Then
                        ComboBoxAlign.SelectedItem = text
                    End If


                Next

            Else
                ComboBoxAlign.SelectedIndex = 0

            End If

        Catch ex As Exception
            MessageBox.Show("Could not load alignment names", "Error", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try


    End Sub
    ''' <summary>
    ''' Follows the user's inside choice and, while UseInside is checked, copies it to the outside
    ''' slot.
    ''' </summary>
    Private Sub ComboBoxInsideStripe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxInsideStripe.SelectionChanged

        selectedInsidePM = DirectCast(ComboBoxInsideStripe.SelectedValue, PavementMarking)

        If UseInside.IsChecked Then
            UseInsideForOutside()


        End If
    End Sub


    ''' <summary>
    ''' While UseInside is checked, any change to the outside combo is reverted to the mirrored
    ''' marking. Otherwise the field simply follows the combo.
    ''' </summary>
    Private Sub ComboBoxOutsideStripe_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxOutsideStripe.SelectionChanged
        If UseInside.IsChecked Then
            ComboBoxOutsideStripe.SelectedValue = selectedOutsidePM

        Else
            selectedOutsidePM = DirectCast(ComboBoxOutsideStripe.SelectedValue, PavementMarking)

        End If


    End Sub
End Class
