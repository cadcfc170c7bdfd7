' Implements the label settings dialog and starts area labeling of hatch entities. Load assigns a
' new ClassLabelSettings to the shared LabelSettings, binds every drop-down to that object's
' dictionaries, fills the text boxes, and only then clears _loading and runs the text style
' handler. Text height is held twice: the formatted text for display and the unformatted Double in
' the box's Tag, which TextHeight reads. Saving copies the control values back into LabelSettings
' and calls SaveSettings. The label-area button saves first, gathers hatch IDs and existing label
' values, and passes both to PlaceMTextLabel.
Imports Autodesk.AutoCAD.DatabaseServices

Namespace EntityManagerCore
Partial Public Class formLabel

    ''' <summary>
    ''' Stays True from construction until the end of Load. Binding DataSource and setting
    ''' SelectedValue in the Load* methods fire SelectedIndexChanged, and the combo handlers return
    ''' early while this is set.
    ''' </summary>
    Private _loading As Boolean = False
    ''' <summary>
    ''' Set while buttonLabelArea_Click runs, so a second click during labeling exits at once.
    ''' </summary>
    Dim ImProcessing As Boolean = False

    ''' <summary>
    ''' Reads Tag rather than Text, so display formatting never changes the value. Tag is Nothing
    ''' when the typed text parses to zero, and then the result is 1. For example, typing "abc"
    ''' gives Val 0, Tag becomes Nothing, and TextHeight returns 1.
    ''' </summary>
    Public ReadOnly Property TextHeight As Double
        Get
            Try
                If TextBoxTextHeight.Tag IsNot Nothing Then
                    Return CDbl(TextBoxTextHeight.Tag)
                End If
            Catch
            End Try
            Return 1
        End Get
    End Property

    Public ReadOnly Property TextRotation As Double
        Get
            Try
                ' Val reads only the leading numeric part of the text: "45.5x" gives 45.5 and "x"
                ' gives 0.
                Return Val(TextBoxTextRotation.Text)
            Catch
            End Try
            Return 0
        End Get
    End Property

    Public ReadOnly Property IDPrefix As String
        Get
            ' The box shows the prefix wrapped in double quotes. Every quote character is removed
            ' here, including any typed inside the prefix: "ID-" yields ID-.
            Return Replace(TextBoxIDPrefix.Text, """", "")
        End Get
    End Property

    Public ReadOnly Property AreaPrefix As String
        Get
            Return Replace(TextBoxAreaPrefix.Text, """", "")
        End Get
    End Property

    Public Sub New()
        _loading = True ' Set loading to true before InitializeComponent to avoid textbox changed events.
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' The text style and layer lookups use LabelSettings, so it must be assigned before this runs.
    ''' _loading must be True so the selection handlers ignore the binding changes.
    ''' </summary>
    Public Sub LoadDropDowns()
        LoadLeaderStyles()
        LoadTextStyles()
        LoadLayers()
        LoadPrecision()
        LoadReadout()

    End Sub

    Private Sub LoadLayers()
        ' Copying into a SortedDictionary orders the layer names with the default string comparer.
        ' A BindingSource over a dictionary exposes KeyValuePair items, which is why Key is
        ' displayed and Value is used as the selected value.
        Dim SortedDict As SortedDictionary(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId) = New SortedDictionary(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)(LabelSettings.LayerDictionary)
        ComboBoxLayer.DataSource = New BindingSource(SortedDict, Nothing)
        ComboBoxLayer.DisplayMember = "Key"
        ComboBoxLayer.ValueMember = "Value"
        Dim objectId As Autodesk.AutoCAD.DatabaseServices.ObjectId
        ' The saved layer is matched by name and then selected by its ObjectId.
        If SortedDict.TryGetValue(LabelSettings.TextLayer, objectId) Then
            ComboBoxLayer.SelectedValue = objectId
        ElseIf ComboBoxLayer.Items.Count > 0 Then
            ' Settings layer is not in file, select first layer in the list
            ComboBoxLayer.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadPrecision()
        ' Each key is the display mask and each value is the matching number of decimal places,
        ' from 0 to 6. The saved precision is selected through the value.
        Dim myDictionary As IDictionary(Of String, Integer) = New Dictionary(Of String, Integer)

        myDictionary.Add("0", 0)
        myDictionary.Add(".0", 1)
        myDictionary.Add(".00", 2)
        myDictionary.Add(".000", 3)
        myDictionary.Add(".0000", 4)
        myDictionary.Add(".00000", 5)
        myDictionary.Add(".000000", 6)

        ComboBoxPrecision.DataSource = New BindingSource(myDictionary, Nothing)
        ComboBoxPrecision.DisplayMember = "Key"
        ComboBoxPrecision.ValueMember = "Value"
        ComboBoxPrecision.SelectedValue = LabelSettings.Precision

    End Sub

    Private Sub LoadReadout()
        Dim Readouts As New ArrayList

        ' The readout choices depend on drawing units. Feet offers square feet and square yards;
        ' any other unit offers only square meters.
        If ClassLabelSettings.DrawingUnits = Autodesk.Civil.Settings.DrawingUnitType.Feet Then
            Readouts.Add(New Readout("Square Feet", Autodesk.Civil.AreaUnitType.SquareFoot))
            Readouts.Add(New Readout("Square Yards", Autodesk.Civil.AreaUnitType.SquareYard))
        Else
            Readouts.Add(New Readout("Square Meters", Autodesk.Civil.AreaUnitType.SquareMeter))
        End If

        ComboBoxReadout.DataSource = Readouts
        ComboBoxReadout.DisplayMember = "Name"
        ComboBoxReadout.ValueMember = "Value"
        ' The saved readout is applied only in feet drawings. Otherwise the combo keeps whatever
        ' item binding selected, and the list has a single entry anyway.
        If ClassLabelSettings.DrawingUnits = Autodesk.Civil.Settings.DrawingUnitType.Feet Then
            ComboBoxReadout.SelectedValue = LabelSettings.Readout

        End If

    End Sub


    Private Sub LoadLeaderStyles()
        Dim SortedDict = New SortedDictionary(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)(LabelSettings.LeaderStyleDictionary)
        ComboBoxLeaderStyle.DataSource = New BindingSource(SortedDict, Nothing)
        ComboBoxLeaderStyle.DisplayMember = "Key"
        ComboBoxLeaderStyle.ValueMember = "Value"
        Dim objectId As Autodesk.AutoCAD.DatabaseServices.ObjectId = New Autodesk.AutoCAD.DatabaseServices.ObjectId
        ' TryGetValue overwrites objectId, so its initial value is never used for selection.
        If SortedDict.TryGetValue(LabelSettings.LeaderStyle, objectId) Then
            ComboBoxLeaderStyle.SelectedValue = objectId
        ElseIf ComboBoxLeaderStyle.Items.Count > 0 Then
            ' Settings style is not in file, select first style in the list
            ComboBoxLeaderStyle.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadTextStyles()
        Dim SortedDict = New SortedDictionary(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)(LabelSettings.TextStyleDictionary)
        ComboBoxTextStyle.DataSource = New BindingSource(SortedDict, Nothing)
        ComboBoxTextStyle.DisplayMember = "Key"
        ComboBoxTextStyle.ValueMember = "Value"
        Dim objectId As Autodesk.AutoCAD.DatabaseServices.ObjectId
        If SortedDict.TryGetValue(LabelSettings.TextStyle, objectId) Then
            ComboBoxTextStyle.SelectedValue = objectId
        ElseIf ComboBoxTextStyle.Items.Count > 0 Then
            ' Settings style is not in file, select first style in the list
            ComboBoxTextStyle.SelectedIndex = 0
        End If
    End Sub


    Private Sub formLabel_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Re-enables the main window button that Load disabled, so the dialog cannot be opened
        ' twice from it.
        moduleMain.frmMain.ToolStripSplitButtonLabelEntity.Enabled = True
    End Sub

    Private Sub formLabel_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Set again because SelectedIndexChanged may fire while the drop-downs are rebound.
        _loading = True
        moduleMain.frmMain.ToolStripSplitButtonLabelEntity.Enabled = False

        ' From here on, the Load* methods and every handler read and write this new instance.
        LabelSettings = New ClassLabelSettings()
        LoadDropDowns()
        TextBoxTextRotation.Text = AcadUtils.FormatAngleValue(LabelSettings.TextRotation)
        TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(LabelSettings.TextHeight)
        ' Setting Text fires TextChanged, which sets Tag from Val of the formatted string. The
        ' exact saved height is therefore written to Tag afterwards.
        TextBoxTextHeight.Tag = LabelSettings.TextHeight
        ' Prefixes are displayed in quotes. IDPrefix and AreaPrefix strip the quotes again when
        ' read.
        TextBoxIDPrefix.Text = """" & LabelSettings.IDPrefix & """"
        TextBoxAreaPrefix.Text = """" & LabelSettings.AreaPrefix & """"
        CheckBoxDrawAreaText.Checked = LabelSettings.DrawAreaText
        CheckBoxAutoLayer.Checked = LabelSettings.AutoLayer
        _loading = False
        textStyleComboBox_SelectedIndexChanged(Nothing, Nothing) 'This event needs to run after loading is done to setup height and rotation fields.
        Me.Visible = True
    End Sub

    Private Sub GetTextHeight()

        Dim myDouble As Double = 0.0

        ' The form is hidden while the drawing prompt runs and shown again whether or not a value
        ' was entered.
        Me.Hide()

        ' Returns True only when a distance was obtained, filling myDouble. On cancel, the box
        ' keeps its previous text and Tag.
        If AcadUtils.GetDistanceValue(myDouble, "Specify Text Height") Then
            TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(myDouble)
            ' Assigned after Text for the same reason as in Load: the TextChanged handler has just
            ' overwritten Tag.
            TextBoxTextHeight.Tag = myDouble
        End If
        Me.Show()

    End Sub

    Private Sub GetTextRotation()

        Dim myDouble As Double = 0.0

        Me.Hide()

        If AcadUtils.GetRotationValue(myDouble) Then
            ' Rotation has no Tag copy. TextRotation parses this formatted text again when it is
            ' needed.
            TextBoxTextRotation.Text = AcadUtils.FormatAngleValue(myDouble)
        End If
        Me.Show()

    End Sub

    Private Sub textHeightButton_Click(sender As Object, e As EventArgs) Handles ButtonTextHeight.Click
        GetTextHeight()
    End Sub

    Private Sub TextBoxTextHeight_TextChanged(sender As Object, e As EventArgs) Handles TextBoxTextHeight.TextChanged
        Try
            ' For example, "2.5" stores 2.5 in Tag, while "0" or non-numeric text clears Tag so
            ' TextHeight falls back to 1.
            Dim mydouble As Double = Val(TextBoxTextHeight.Text)
            TextBoxTextHeight.Tag = If(mydouble = 0, Nothing, CObj(mydouble))
        Catch ex As Exception
            ' bad input
        End Try
    End Sub

    Private Sub textHeightTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxTextHeight.Validating
        ' Rewrites the box from Tag. Setting Text fires TextChanged, so Tag is set back to the
        ' unformatted height afterwards.
        Dim height As Double = TextHeight
        TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(height)
        TextBoxTextHeight.Tag = height
    End Sub


    Private Sub textRotationButton_Click(sender As Object, e As EventArgs) Handles textRotationButton.Click
        GetTextRotation()
    End Sub

    Private Sub textRotationTextBox_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxTextRotation.Validating
        ' Normalizes whatever the text parses as: non-numeric input is rewritten as a formatted 0.
        TextBoxTextRotation.Text = AcadUtils.FormatAngleValue(CDbl(TextRotation.ToString))
    End Sub

    Private Sub ComboBoxLeaderStyle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxLeaderStyle.SelectedIndexChanged
        If _loading Then
            Return
        End If
        Dim selectedItem = ComboBoxLeaderStyle.SelectedItem
        Dim selectedPair = If(selectedItem Is Nothing,
                              New KeyValuePair(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)(),
                              CType(selectedItem, KeyValuePair(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)))
        Dim objectId = LabelSettings.LeaderStyleDictionary(selectedPair.Key)
        ' The style is recorded by name. LeaderAnnotationState is read only after this assignment.
        LabelSettings.LeaderStyle = selectedPair.Key
        If LabelSettings.LeaderAnnotationState = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False Then
            ' The indicator is shown only when the state is exactly False.
            PictureBoxLeaderAnnotative.Visible = True
        Else
            PictureBoxLeaderAnnotative.Visible = False
        End If

    End Sub

    Private Sub textStyleComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBoxTextStyle.SelectedIndexChanged
        If _loading Then
            Return
        End If

        Dim selectedItem = ComboBoxTextStyle.SelectedItem
        Dim selectedPair = If(selectedItem Is Nothing,
                              New KeyValuePair(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)(),
                              CType(selectedItem, KeyValuePair(Of String, Autodesk.AutoCAD.DatabaseServices.ObjectId)))
        Dim objectId = LabelSettings.TextStyleDictionary(selectedPair.Key)
        LabelSettings.TextStyle = selectedPair.Key

        'Annotation scale check
        Dim TextStyleHeight As Double = 0
        ' A height of 0 is the case the check below treats as no fixed style height.
        TextStyleHeight = AcadUtils.GetTextStyleHeight(objectId)

        ' When the style is not annotative and has a fixed nonzero height, the height controls are
        ' locked and forced to that height. Tag is set so TextHeight, and therefore
        ' SaveLabelSettings, use it. For example, a style fixed at 2.5 locks the box at 2.5.
        ' Otherwise the controls are re-enabled and keep their previous value.
        If LabelSettings.TextAnnotationState = Autodesk.AutoCAD.DatabaseServices.AnnotativeStates.False AndAlso TextStyleHeight <> 0 Then
            PictureBoxTextAnnotative.Visible = True
            LabelTextHeight.Enabled = False
            TextBoxTextHeight.Enabled = False
            ButtonTextHeight.Enabled = False
            TextBoxTextHeight.Text = AcadUtils.FormatDistanceValue(TextStyleHeight)
            TextBoxTextHeight.Tag = TextStyleHeight

        Else
            PictureBoxTextAnnotative.Visible = False
            LabelTextHeight.Enabled = True
            TextBoxTextHeight.Enabled = True
            ButtonTextHeight.Enabled = True
        End If

    End Sub

    Private Sub TextBoxIDPrefix_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxIDPrefix.Validating
        ' Re-wraps the prefix, so a value typed without quotes gains them, and inner quotes are
        ' dropped: ab"c becomes "abc".
        TextBoxIDPrefix.Text = """" & IDPrefix & """"
    End Sub

    Private Sub TextBoxAreaPrefix_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TextBoxAreaPrefix.Validating
        TextBoxAreaPrefix.Text = """" & AreaPrefix & """"
    End Sub

    Private Sub buttonExitAndSave_Click(sender As Object, e As EventArgs) Handles buttonExitAndSave.Click
        SaveLabelSettings()
        Me.Close()
        Return
    End Sub

    ''' <summary>
    ''' Text style, layer and leader style are stored by the combo's displayed text, which is the
    ''' dictionary key name. Precision and readout are stored through SelectedValue. Any exception
    ''' is logged rather than raised, so the callers still close or continue.
    ''' </summary>
    Private Sub SaveLabelSettings()
        Try
            Dim mySettings As ClassLabelSettings = LabelSettings
            mySettings.TextRotation = TextRotation
            mySettings.TextHeight = TextHeight
            mySettings.TextStyle = ComboBoxTextStyle.Text
            mySettings.TextLayer = ComboBoxLayer.Text
            mySettings.LeaderStyle = ComboBoxLeaderStyle.Text
            mySettings.Precision = CInt(ComboBoxPrecision.SelectedValue)
            Dim myReadout As Autodesk.Civil.AreaUnitType = ComboBoxReadout.SelectedValue

            ' Only the feet-based readouts are written. A square meter choice leaves the stored
            ' readout unchanged.
            If myReadout = Autodesk.Civil.AreaUnitType.SquareFoot Or myReadout = Autodesk.Civil.AreaUnitType.SquareYard Then
                mySettings.Readout = ComboBoxReadout.SelectedValue
            Else
                'Do nothing for now
            End If

            mySettings.IDPrefix = IDPrefix
            mySettings.AreaPrefix = AreaPrefix
            mySettings.DrawAreaText = CheckBoxDrawAreaText.Checked
            mySettings.AutoLayer = CheckBoxAutoLayer.Checked

            mySettings.SaveSettings()

            mySettings = Nothing
        Catch myException As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + myException.Message)
        Catch myException As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + myException.Message)
        End Try

    End Sub


    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles buttonCancel.Click
        Me.Close()
        Return
    End Sub

    Private Sub buttonLabelArea_Click(sender As Object, e As EventArgs) Handles buttonLabelArea.Click
        If ImProcessing Then Exit Sub

        ' The form is hidden and the settings are saved before any entities are gathered or
        ' labeled.
        Me.Visible = False
        SaveLabelSettings()
        Try
            Dim ObjectIDs As ObjectId() = Nothing
            Dim TextObjectIDs As ObjectId() = Nothing
            ImProcessing = True
            Dim ExistingLabels As New List(Of String)
            If CheckBoxLabelAllAreas.Checked Then
                ' In all-areas mode every matching hatch is taken. The existing MText and MLeader
                ' contents are then scanned, and their label values are passed on with the hatch
                ' IDs.
                ObjectIDs = EntityGetter.GetAllPeltelinEntities("HATCH")

                'Next we want to ignore those areas that already have labels:
                TextObjectIDs = EntityGetter.GetAllEntities(acTypValArraySelectionFilter_MTEXT_MLEADER)
                ' The transaction only reads objects and is committed after the loop.
                Using myTransaction As Transaction = doc.TransactionManager.StartTransaction()
                    For Each objectId As ObjectId In TextObjectIDs
                        ' Each entity has its own Try, so one unreadable object is logged and the
                        ' loop moves on.
                        Try
                            Dim Contents As String = ""
                            Dim values() As String
                            Select Case objectId.ObjectClass.DxfName
                                Case "MTEXT"
                                    Dim myMtext As MText = myTransaction.GetObject(objectId, OpenMode.ForRead)
                                    Contents = myMtext.Contents
                                Case "MULTILEADER"
                                    Dim myMLeader As MLeader = myTransaction.GetObject(objectId, OpenMode.ForRead)
                                    Contents = myMLeader.MText.Contents
                                Case Else
                                    ed_WriteMessage("No eligible entities selected.")
                                    Continue For
                            End Select

                            ' "\P" is the MText paragraph break. The last space-separated word of
                            ' the first paragraph is taken as the label value.
                            values = Split(Contents, "\P")
                            If values(0) <> "" Then
                                ' InStrRev returns a 1-based position, which equals the 0-based
                                ' index after the space. For example, "ID 12" gives 3, and
                                ' Substring(3) is "12". With no space it returns 0, and the whole
                                ' paragraph is used.
                                Dim start As Integer = InStrRev(values(0), " ", , CompareMethod.Binary)
                                Dim labelValue As String = values(0).Substring(start)
                                ExistingLabels.Add(labelValue)
                            End If

                        Catch myException As Autodesk.AutoCAD.Runtime.Exception
                            Main.Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + myException.Message)
                        Catch myException As Exception
                            Main.Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + myException.Message)
                        End Try
                    Next
                    myTransaction.Commit()
                End Using

            Else
                ObjectIDs = EntityGetter.GetPeltelinEntities("HATCH", True)

            End If

            ' ObjectIDs stays Nothing when the getter returns no array.
            If ObjectIDs IsNot Nothing Then
                PlaceMTextLabel(ObjectIDs, ExistingLabels)
            Else
                ed_WriteMessage("No hatch area with pay item data selected.")
            End If

        Catch myException As Autodesk.AutoCAD.Runtime.Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + myException.Message)
        Catch myException As Exception
            Main.Log.Error("Exception in: " + System.Reflection.MethodBase.GetCurrentMethod().Name + " Reason: " + myException.Message)
        End Try
        ' Reached after either catch as well, so the guard is cleared and the form reappears even
        ' when labeling fails.
        ImProcessing = False
        Me.Visible = True
    End Sub

    Private Sub CheckBoxDrawAreaText_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxDrawAreaText.CheckedChanged
    End Sub

    Private Sub CheckBoxAutoLayer_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxAutoLayer.CheckedChanged

        ComboBoxLayer.Enabled = Not CheckBoxAutoLayer.Checked 'When auto-layer is checked, the label layer should match the hatch layer.

    End Sub
End Class
End Namespace
