' Dialog for creating or editing one sub-line of the shared multiline held in formMLine.MLine. A
' sub-line has a name, an optional pay item, a drawing layer and an offset. The constructors fill
' the controls for a blank entry, for an entry prefilled from a pay item, or for an existing
' sub-line; the last also shows the Edit button. Add appends a newly built sub-line to
' formMLine.MLine.SubLines, while Edit swaps the new one in at the old one's position. The
' selLayer field holds the layer name to preselect when the layer combo is filled.
Imports System.Windows.Forms
Imports MLineTool.classUtiles
Imports MLineTool.classSubLine
Public Class formSubLine

    ''' <summary>
    ''' Set only by the editing constructor; buttonEdit_Click uses it to find the position to
    ''' replace.
    ''' </summary>
    Private prevSubline As classSubLine
    ''' <summary>
    ''' Name of the layer to preselect in the combo; Add and Edit later overwrite it with the chosen
    ''' layer.
    ''' </summary>
    Private selLayer As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal name As String, ByVal payitem As PayItemDataBase.Payitem, ByVal offset As Double)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        textboxName.Text = name
        ' The Tag holds the pay item object itself, and Add and Edit read it back from there; the
        ' label text is only for display.
        labelPayItem.Tag = payitem
        labelPayItem.Text = payitem.Attributes.Description
        textboxOffset.Text = offset

    End Sub

    Public Sub New(ByVal subline As classSubLine)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        prevSubline = subline
        textboxName.Text = subline.Name

        ' With no pay item, the Tag stays empty, so the rebuilt sub-line is saved without one.
        If subline.PayItem IsNot Nothing Then
            labelPayItem.Tag = subline.PayItem
            labelPayItem.Text = subline.PayItem.Attributes.Description
        End If

        selLayer = subline.Layer
        textboxOffset.Text = subline.Offset
        LoadLayers()
        buttonEdit.Visible = True
    End Sub

    Private Sub formSubLine_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        LoadLayers()
    End Sub

    Private Sub LoadLayers()
        Try
            ' load layers
            comboBoxLayers.DataSource = Nothing
            comboBoxLayers.Items.Clear()

            comboBoxLayers.DataSource = GetAllLayers()
            comboBoxLayers.DisplayMember = "Name"

            If selLayer IsNot Nothing Then
                ' The match ignores case, so a remembered "ROAD" selects a layer named "road"; if
                ' several names match, the last one stays selected.
                For Each layer As classLayer In comboBoxLayers.Items
                    If String.Equals(layer.Name, selLayer, StringComparison.CurrentCultureIgnoreCase) Then
                        comboBoxLayers.SelectedItem = layer
                    End If
                Next
            Else
                If comboBoxLayers.Items.Count > 0 Then
                    comboBoxLayers.SelectedIndex = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("Could not load layers", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub buttonCancel_Click(sender As System.Object, e As System.EventArgs) Handles buttonCancel.Click
        Me.Close()
    End Sub

    Private Sub buttonAdd_Click(sender As System.Object, e As System.EventArgs) Handles buttonAdd.Click
        If Not ValidateForm() Then Exit Sub
        Try

            Dim subline As New classSubLine
            selLayer = DirectCast(comboBoxLayers.SelectedItem, classLayer).Name
            ' A blank name falls back to the layer name, so an unnamed sub-line on layer "Curb" is
            ' named "Curb".
            If textboxName.Text IsNot String.Empty Then
                subline.Name = textboxName.Text
            Else
                subline.Name = selLayer
            End If

            If labelPayItem.Tag IsNot Nothing Then subline.PayItem = DirectCast(labelPayItem.Tag, PayItemDataBase.Payitem)

            subline.Layer = selLayer
            subline.Offset = Double.Parse(textboxOffset.Text)

            ' The shared multiline is created on first use with the name "MLine".
            If formMLine.MLine Is Nothing Then formMLine.MLine = New classMLine("MLine")
            formMLine.MLine.SubLines.Add(subline)
            ' DialogResult is set only on success; Finally closes the form either way, and a
            ' failure reaches the caller as a new exception.
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            Throw New Exception(String.Format("Error, could not add subline."))
        Finally
            Me.Close()
        End Try
    End Sub

    Private Sub buttonEdit_Click(sender As System.Object, e As System.EventArgs) Handles buttonEdit.Click
        If Not ValidateForm() Then Exit Sub
        Try

            Dim subline As New classSubLine
            selLayer = DirectCast(comboBoxLayers.SelectedItem, classLayer).Name
            If textboxName.Text IsNot String.Empty Then
                subline.Name = textboxName.Text
            Else
                subline.Name = selLayer
            End If

            If labelPayItem.Tag IsNot Nothing Then subline.PayItem = DirectCast(labelPayItem.Tag, PayItemDataBase.Payitem)

            subline.Layer = selLayer
            subline.Offset = Double.Parse(textboxOffset.Text)

            ' Removing the old object and inserting the new one at the saved index keeps the
            ' sub-lines in their original order.
            Dim i As Integer = formMLine.MLine.SubLines.IndexOf(prevSubline)
            formMLine.MLine.SubLines.Remove(prevSubline)
            formMLine.MLine.SubLines.Insert(i, subline)
            Me.DialogResult = DialogResult.OK

        Catch ex As Exception
            Throw New Exception(String.Format("Error, could not edit subline."))
        Finally
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' When this returns False, the button handlers exit quietly and the form stays open for
    ''' correction.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        If textboxOffset.Text Is String.Empty Then
            Return False
        ElseIf Not IsNumeric(textboxOffset.Text) Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub buttonPayItem_Click(sender As Object, e As System.EventArgs) Handles buttonPayItem.Click

        Dim f As New formPayItemDatabase

        Dim itemFound As Boolean = False

        ' If the pay-item dialog is cancelled, the current pay item and layer are left unchanged.
        f.ShowDialog()
        If f.DialogResult = Windows.Forms.DialogResult.OK Then

            labelPayItem.Tag = f.SelectedPayItem
            labelPayItem.Text = f.SelectedPayItem.Attributes.Description

            'change the layer on the combo box and inform the user that the pay item drawing layer
            'should exist in the dwg file
            selLayer = f.SelectedPayItem.Attributes.Layer
            ' If no layer matches, the combo keeps its current selection; Add and Edit take the
            ' layer from the combo, not from the pay item.
            For Each layer As classLayer In comboBoxLayers.Items
                If layer.Name = selLayer Then
                    itemFound = True
                    comboBoxLayers.SelectedItem = layer
                End If
            Next

            If Not itemFound Then MessageBox.Show(String.Format("Selected payitem's layer not found in drawing.  Please add the layer to the drawing."))
            ' The layer follows the pay item, so the combo is locked only when that layer was found.
            comboBoxLayers.Enabled = Not itemFound
        End If
        f.Dispose()
    End Sub

    Private Sub textboxOffset_LostFocus(sender As Object, e As System.EventArgs) Handles textboxOffset.LostFocus
        Try
            If textboxOffset.Text IsNot Nothing Then
                ' The converted text replaces the typed text. Leaving the box to click Add or Edit
                ' raises LostFocus first, so ValidateForm normally sees the converted value. If
                ' conversion fails, the typed text is kept and only a message is shown.
                textboxOffset.Text = ConvertFeetAndInchesToDecimalFeet(textboxOffset.Text)
            End If
        Catch ex As Exception
            MessageBox.Show("Could not convert feet and inches to decimal feet.", "Error")
        End Try

    End Sub
End Class
