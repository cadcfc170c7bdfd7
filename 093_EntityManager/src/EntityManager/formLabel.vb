' Edits the label settings held in moduleMain.LabelSettings and starts area labeling of hatches.
' On load the form puts a fresh ClassLabelSettings in place, fills the combo boxes from its
' dictionaries and copies its saved values into the controls. It then clears _loading and runs the
' text style handler once, so the height controls match the chosen style. Text height is carried
' in TextBoxTextHeight.Tag rather than parsed from the text, and TextChanged, Validating, drawing
' picks and style selection keep that Tag up to date. Both Save and Label Area copy the controls
' back through SaveLabelSettings; Label Area then collects hatch ids, and optionally the IDs
' already used by existing labels, and passes them to moduleLabel.PlaceMTextLabel.
Imports Autodesk
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManager
Public Class formLabel

    ' Get text height from textHeightTextBox.
    Public ReadOnly Property TextHeight() As Double
        Get
            ' Tag holds the raw height as a boxed Double; a CDbl failure is swallowed and, like a
            ' Nothing Tag, falls through to the default.
            Try
                If TextBoxTextHeight.Tag IsNot Nothing Then
                    Return CDbl(TextBoxTextHeight.Tag)
                End If
            Catch ex As Exception

            End Try

            ' Returned when Tag is Nothing, for example after the user typed 0 or non-numeric
            ' text, because TextChanged then clears Tag.
            Return 1
        End Get
    End Property

    'Get Text Rotation from textRotationTextBox.
    Public ReadOnly Property TextRotation() As Double
        Get
            Try
                ' Val reads only the leading number, so "45abc" gives 45 and "abc" gives 0; any
                ' exception also yields 0.
                Return Val(TextBoxTextRotation.Text)
            Catch
                Return 0
            End Try
        End Get
    End Property

    ' Get ID Prefix from IDPrefixTextBox
    Public ReadOnly Property IDPrefix() As String
        Get
            ' The prefix boxes show the value wrapped in double quotes, so every quote character
            ' is removed here to return the bare prefix; typing "ID-" with its quotes gives ID-.
            Return Replace(TextBoxIDPrefix.Text, Chr(34), "")
        End Get
    End Property

    ' Get Area Prefix from AreaPrefixTextBox
    Public ReadOnly Property AreaPrefix() As String
        Get
            Return Replace(TextBoxAreaPrefix.Text, Chr(34), "")
        End Get
    End Property

    ''' <summary>
    ''' Suppresses the combo box SelectedIndexChanged handlers while data sources are bound and
    ''' selections are set, because binding raises those events before the settings and controls are
    ''' complete.
    ''' </summary>
    Private _loading As Boolean = False
    ''' <summary>
    ''' Guards buttonLabelArea_Click against starting a second labeling pass while one is running.
    ''' </summary>
    Private ImProcessing As Boolean = False

    Public Sub New()
        ' Set before InitializeComponent so that events raised during designer setup are ignored
        ' by the handlers.
        _loading = True
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Each loader reads moduleMain.LabelSettings, so that object must already be assigned, as
    ''' formLabel_Load does before calling this.
    ''' </summary>
    Public Sub LoadDropDowns()
        LoadLeaderStyles()
        LoadTextStyles()
        LoadLayers()
        LoadPrecision()
        LoadReadout()
    End Sub

    Private Sub LoadLayers()
        ' Copying into a SortedDictionary lists layers alphabetically by name; the BindingSource
        ' exposes KeyValuePair items, which is why the handlers cast SelectedItem to KeyValuePair.
        Dim tempDictionary As New SortedDictionary(Of String, ObjectId)(moduleMain.LabelSettings.LayerDictionary)
        ' set the datasource with the binding source
        ComboBoxLayer.DataSource = New BindingSource(tempDictionary, Nothing)
        ' row names are the keys
        ComboBoxLayer.DisplayMember = "Key"
        ' the row Ids are the values
        ComboBoxLayer.ValueMember = "Value"
        ' select the item that is also in the layerSettings
        Dim linetypeId As ObjectId
        ' Restores the saved layer by name; an unknown name selects the first entry, and an empty
        ' dictionary leaves nothing selected.
        If tempDictionary.TryGetValue(moduleMain.LabelSettings.TextLayer, linetypeId) Then
            ComboBoxLayer.SelectedValue = linetypeId
        Else
            If (ComboBoxLayer.Items.Count > 0) Then
                ComboBoxLayer.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub LoadPrecision()
        ' Keys are the display masks and values the number of decimal places, so ".00" maps to 2.
        Dim tempDictionary As IDictionary(Of String, Integer) = New Dictionary(Of String, Integer)
        tempDictionary.Add("0", 0)
        tempDictionary.Add(".0", 1)
        tempDictionary.Add(".00", 2)
        tempDictionary.Add(".000", 3)
        tempDictionary.Add(".0000", 4)
        tempDictionary.Add(".00000", 5)
        tempDictionary.Add(".000000", 6)
        ' set the datasource with the binding source
        ComboBoxPrecision.DataSource = New BindingSource(tempDictionary, Nothing)
        ' row names are the keys
        ComboBoxPrecision.DisplayMember = "Key"
        ' the row Ids are the values
        ComboBoxPrecision.ValueMember = "Value"
        ' Selects the entry whose value equals the saved precision.
        ComboBoxPrecision.SelectedValue = moduleMain.LabelSettings.Precision
    End Sub

    Private Sub LoadReadout()

        ' Readout items expose Name and Value properties; feet drawings offer square feet and
        ' square yards, and all other drawings offer only square meters.
        Dim readoutList As New ArrayList
        If (ClassLabelSettings.DrawingUnits = Civil.Settings.DrawingUnitType.Feet) Then
            readoutList.Add(New Readout("Square Feet", Civil.AreaUnitType.SquareFeet))
            readoutList.Add(New Readout("Square Yards", Civil.AreaUnitType.SquareYards))
        Else
            readoutList.Add(New Readout("Square Meters", Civil.AreaUnitType.SquareMeters))
        End If


        ComboBoxReadout.DataSource = readoutList
        ComboBoxReadout.DisplayMember = "Name"
        ComboBoxReadout.ValueMember = "Value"

        ' The saved readout is restored only for feet drawings; otherwise the single square meters
        ' entry stays selected as the list's first item.
        If (ClassLabelSettings.DrawingUnits = Civil.Settings.DrawingUnitType.Feet) Then
            ComboBoxReadout.SelectedValue = moduleMain.LabelSettings.Readout
        End If

    End Sub

    Private Sub LoadLeaderStyles()
        Dim tempDictionary As New SortedDictionary(Of String, ObjectId)(moduleMain.LabelSettings.LeaderStyleDictionary)
        ' set the datasource with the binding source
        ComboBoxLeaderStyle.DataSource = New BindingSource(tempDictionary, Nothing)
        ' row names are the keys
        ComboBoxLeaderStyle.DisplayMember = "Key"
        ' the row Ids are the values
        ComboBoxLeaderStyle.ValueMember = "Value"
        ' select the item that is also in the layerSettings
        Dim linetypeId As ObjectId = New ObjectId
        ' Same selection rule as for layers: the saved name if present, else the first entry.
        If tempDictionary.TryGetValue(moduleMain.LabelSettings.LeaderStyle, linetypeId) Then
            ComboBoxLeaderStyle.SelectedValue = linetypeId
        Else
            If (ComboBoxLeaderStyle.Items.Count > 0) Then
                ComboBoxLeaderStyle.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub LoadTextStyles()
        Dim tempDictionary As New SortedDictionary(Of String, ObjectId)(moduleMain.LabelSettings.TextStyleDictionary)
        ' set the datasource with the binding source
        ComboBoxTextStyle.DataSource = New BindingSource(tempDictionary, Nothing)
        ' row names are the keys
        ComboBoxTextStyle.DisplayMember = "Key"
        ' the row Ids are the values
        ComboBoxTextStyle.ValueMember = "Value"
        ' select the item that is also in the layerSettings
        Dim textStyleId As ObjectId
        ' Same selection rule as for layers: the saved name if present, else the first entry.
        If tempDictionary.TryGetValue(moduleMain.LabelSettings.TextStyle, textStyleId) Then
            ComboBoxTextStyle.SelectedValue = textStyleId
        Else
            If (ComboBoxTextStyle.Items.Count > 0) Then
                ComboBoxTextStyle.SelectedIndex = 0
            End If
        End If
    End Sub

    Private Sub formLabel_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Re-enables the main form's label button that formLabel_Load disabled, so the form can be
        ' opened again once this one is gone.
        frmMain.ToolStripSplitButtonLabelEntity.Enabled = True
    End Sub

    Private Sub formLabel_Load(sender As Object, e As EventArgs) Handles Me.Load
        _loading = True

        frmMain.ToolStripSplitButtonLabelEntity.Enabled = False

        ' Each load replaces any earlier settings object; all loaders and handlers afterwards read
        ' and write this instance.
        moduleMain.LabelSettings = New ClassLabelSettings

        LoadDropDowns()

        TextBoxTextRotation.Text = AcadUtils.FormatAngleValue(moduleMain.LabelSettings.TextRotation)
        TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(moduleMain.LabelSettings.TextHeight)
        ' Tag gets the unformatted value so that TextHeight does not depend on parsing the
        ' formatted text.
        TextBoxTextHeight.Tag = moduleMain.LabelSettings.TextHeight

        ' Prefixes are shown wrapped in quotes; the IDPrefix and AreaPrefix properties strip them
        ' again.
        TextBoxIDPrefix.Text = Chr(34) & moduleMain.LabelSettings.IDPrefix & Chr(34)
        TextBoxAreaPrefix.Text = Chr(34) & moduleMain.LabelSettings.AreaPrefix & Chr(34)

        CheckBoxDrawAreaText.Checked = moduleMain.LabelSettings.DrawAreaText
        CheckBoxAutoLayer.Checked = moduleMain.LabelSettings.AutoLayer

        _loading = False
        ' Selection changes during LoadDropDowns were ignored, so the handler is run once here to
        ' apply the chosen text style's height and enable or disable the height controls.
        textStyleComboBox_SelectedIndexChanged(Nothing, Nothing)
        Me.Visible = True
    End Sub


    ' Get text height using drawing.
    Private Sub GetTextHeight()
        Dim textHeightTest As Double = 0
        ' The form is hidden so the user can pick in the drawing and is shown again whether or not
        ' the prompt succeeds; the text and Tag change only on success, so cancelling keeps the
        ' previous height.
        Me.Hide()
        If (AcadUtils.GetDistanceValue(textHeightTest, "Specify Text Height") = True) Then
            TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(textHeightTest)
            TextBoxTextHeight.Tag = textHeightTest
        End If
        Me.Show()
    End Sub

    ' Get text rotation using drawing.
    Private Sub GetTextRotation()
        Dim textRotationTest As Double = 0
        Me.Hide()
        ' On a cancelled prompt the rotation box keeps its previous text.
        If (AcadUtils.GetRotationValue(textRotationTest) = True) Then
            TextBoxTextRotation.Text = AcadUtils.FormatAngleValue(textRotationTest)
        End If
        Me.Show()
    End Sub

    ' Get text height using drawing.
    Private Sub textHeightButton_Click(sender As Object, e As EventArgs) Handles ButtonTextHeight.Click
        GetTextHeight()
    End Sub

    Private Sub TextBoxTextHeight_TextChanged(sender As Object, e As EventArgs) Handles TextBoxTextHeight.TextChanged
        Try
            ' Typing "2.5" stores 2.5 in Tag; empty, zero or non-numeric text gives 0 and clears
            ' Tag, so TextHeight falls back to 1.
            Dim value As Double = Val(TextBoxTextHeight.Text)
            TextBoxTextHeight.Tag = If(value = 0, Nothing, CObj(value))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub textHeightTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxTextHeight.Validating
        ' Rewriting Text here fires TextChanged again, so Tag is set back to the unformatted
        ' height afterwards.
        Dim height As Double = TextHeight
        TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(height)
        TextBoxTextHeight.Tag = height
    End Sub

    ' Get text rotation using drawing.
    Private Sub textRotationButton_Click(sender As Object, e As EventArgs) Handles textRotationButton.Click
        GetTextRotation()
    End Sub

    Private Sub textRotationTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxTextRotation.Validating
        ' Round-trips the text through TextRotation (parsed by Val, then converted to a string and
        ' back to Double) before reformatting it as an angle.
        TextBoxTextRotation.Text = AcadUtils.FormatAngleValue(CDbl(TextRotation.ToString))
    End Sub

    Private Sub ComboBoxLeaderStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxLeaderStyle.SelectedIndexChanged
        If Not _loading Then
            ' The pair's key is used to look up the id in LeaderStyleDictionary, which throws if
            ' the key is absent; only the name is stored in the settings.
            Dim selected As KeyValuePair(Of String, ObjectId) = Me.ComboBoxLeaderStyle.SelectedItem
            Dim selectedLeaderStyleId As ObjectId = moduleMain.LabelSettings.LeaderStyleDictionary(selected.Key)
            moduleMain.LabelSettings.LeaderStyle = selected.Key

            If moduleMain.LabelSettings.LeaderAnnotationState = AnnotativeStates.False Then
                PictureBoxLeaderAnnotative.Visible = True
            Else
                PictureBoxLeaderAnnotative.Visible = False
            End If

        End If
    End Sub

    Private Sub textStyleComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTextStyle.SelectedIndexChanged
        If Not _loading Then
            Dim selectedTextStyleKeyValuePair As KeyValuePair(Of String, ObjectId) = Me.ComboBoxTextStyle.SelectedItem
            Dim selectedTextStyleId As ObjectId = moduleMain.LabelSettings.TextStyleDictionary(selectedTextStyleKeyValuePair.Key)
            moduleMain.LabelSettings.TextStyle = selectedTextStyleKeyValuePair.Key

            Dim textStyleHeight As Double = 0
            ' Reads the height fixed by the selected text style; 0 means the style leaves the
            ' height free.
            textStyleHeight = AcadUtils.GetTextStyleHeight(selectedTextStyleId)

            ' When the style has a fixed nonzero height and TextAnnotationState is False, the
            ' height controls are locked and the style's height is copied into the text and Tag,
            ' so the saved height equals the style height.
            If moduleMain.LabelSettings.TextAnnotationState = AnnotativeStates.False AndAlso textStyleHeight <> 0 Then
                PictureBoxTextAnnotative.Visible = True
                LabelTextHeight.Enabled = False
                TextBoxTextHeight.Enabled = False
                ButtonTextHeight.Enabled = False
                TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(textStyleHeight)
                TextBoxTextHeight.Tag = textStyleHeight
            Else
                PictureBoxTextAnnotative.Visible = False
                LabelTextHeight.Enabled = True
                TextBoxTextHeight.Enabled = True
                ButtonTextHeight.Enabled = True
            End If
        End If
    End Sub

    Private Sub TextBoxIDPrefix_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxIDPrefix.Validating
        ' Re-wraps the stripped prefix in exactly one pair of quotes after editing.
        TextBoxIDPrefix.Text = Chr(34) & IDPrefix & Chr(34)
    End Sub

    Private Sub TextBoxAreaPrefix_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxAreaPrefix.Validating
        TextBoxAreaPrefix.Text = Chr(34) & AreaPrefix & Chr(34)
    End Sub

    Private Sub buttonExitAndSave_Click(sender As Object, e As EventArgs) Handles buttonExitAndSave.Click
        SaveLabelSettings()
        Close()
    End Sub

    Private Sub SaveLabelSettings()
        ' Copies every control into the shared settings, then SaveSettings persists them; any
        ' exception is logged and skips the remaining assignments and the save.
        Try
            Dim labelSettings As ClassLabelSettings = moduleMain.LabelSettings
            labelSettings.TextRotation = TextRotation
            labelSettings.TextHeight = TextHeight
            ' Combo box Text is the display name, which is the dictionary key, so names are saved
            ' rather than ObjectIds.
            labelSettings.TextStyle = ComboBoxTextStyle.Text
            labelSettings.TextLayer = ComboBoxLayer.Text
            labelSettings.LeaderStyle = ComboBoxLeaderStyle.Text
            labelSettings.Precision = CInt(ComboBoxPrecision.SelectedValue)
            Dim unit As Civil.AreaUnitType = CInt(ComboBoxReadout.SelectedValue)
            ' Only feet-based readouts are written; with square meters the previously saved
            ' Readout stays unchanged.
            If unit = Civil.AreaUnitType.SquareFeet Or unit = Civil.AreaUnitType.SquareYards Then
                labelSettings.Readout = CInt(ComboBoxReadout.SelectedValue)
            End If
            labelSettings.IDPrefix = IDPrefix
            labelSettings.AreaPrefix = AreaPrefix
            labelSettings.DrawAreaText = CheckBoxDrawAreaText.Checked
            labelSettings.AutoLayer = CheckBoxAutoLayer.Checked
            labelSettings.SaveSettings()
            labelSettings = Nothing

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click
        Close()
    End Sub


    Private Sub buttonLabelArea_Click(sender As Object, e As EventArgs) Handles buttonLabelArea.Click
        ' The form is hidden and the settings are saved first, so LabelSettings holds the values
        ' just entered before labeling starts.
        If Not ImProcessing Then
            Me.Visible = False
            SaveLabelSettings()
            Try
                Dim objIds() As ObjectId
                Dim allAreaObjectIds() As ObjectId = Nothing

                ImProcessing = True

                ' Stays empty unless CheckBoxLabelAllAreas is checked, in which case it collects
                ' IDs already used in the drawing.
                Dim existingIDs As New List(Of String)

                If CheckBoxLabelAllAreas.Checked = True Then
                    objIds = EntityGetter.GetAllPeltelinEntities("HATCH")
                    ' All MText and MLeader ids are gathered so that their first lines can be
                    ' scanned for existing IDs.
                    allAreaObjectIds = EntityGetter.GetAllEntities(acTypValArraySelectionFilter_MTEXT_MLEADER)
                    Using trans As Transaction = doc.TransactionManager.StartTransaction()
                        For Each areaObjectId As ObjectId In allAreaObjectIds
                            Try
                                Dim areaText = ""
                                ' The DXF class name tells plain MText apart from multileaders;
                                ' any other class writes a message and is skipped.
                                Select Case areaObjectId.ObjectClass.DxfName
                                    Case "MTEXT"
                                        areaText = CType(trans.GetObject(areaObjectId, OpenMode.ForRead), MText).Contents
                                    Case "MULTILEADER"
                                        areaText = CType(trans.GetObject(areaObjectId, OpenMode.ForRead), MLeader).MText.Contents
                                    Case Else
                                        ed_WriteMessage("No eligible entities selected.")
                                        Continue For
                                End Select
                                ' "\P" is the MText paragraph break, so lines(0) is the first
                                ' paragraph, and the text after its last space is taken as the ID:
                                ' "ID 12\PArea 300" yields "12"; with no space, InStrRev returns 0
                                ' and the whole line is taken.
                                Dim lines() As String = Split(areaText, "\P")
                                If Not lines(0) = "" Then
                                    Dim index = InStrRev(lines(0), " ")
                                    Dim area = lines(0).Substring(index)
                                    existingIDs.Add(area)
                                End If

                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                ' Errors on a single entity are logged and the loop moves on to
                                ' the next one.
                                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                            Catch ex As Exception
                                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                            End Try
                        Next
                        ' The transaction was used only for reading; committing ends it.
                        trans.Commit()
                    End Using
                Else
                    ' Otherwise hatch ids come from GetPeltelinEntities with True, and no existing
                    ' IDs are collected.
                    objIds = EntityGetter.GetPeltelinEntities("HATCH", True)
                End If

                ' A Nothing result means no eligible hatches were found, so only a message is
                ' written.
                If Not objIds Is Nothing Then
                    moduleLabel.PlaceMTextLabel(objIds, existingIDs)
                Else
                    ed_WriteMessage("No hatch area with pay item data selected.")
                End If

            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            Catch ex As Exception
                Main.Log.Error("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
            End Try
            ' Because the catches swallow exceptions, the flag is reset and the form shown again
            ' after both success and a logged failure.
            ImProcessing = False
            Me.Visible = True
        End If
    End Sub

    Private Sub CheckBoxDrawAreaText_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxDrawAreaText.CheckedChanged

    End Sub

    Private Sub CheckBoxAutoLayer_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAutoLayer.CheckedChanged
        ' Auto layer takes the layer choice away from the user, so the manual layer combo box is
        ' disabled while it is checked.
        ComboBoxLayer.Enabled = Not CheckBoxAutoLayer.Checked
    End Sub
End Class
End Namespace
