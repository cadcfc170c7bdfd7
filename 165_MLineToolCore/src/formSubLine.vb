' Builds one subline (name, pay item, layer, offset) and either appends it to the shared
' formMLine.MLine or swaps it in for an existing one. The constructor that takes a subline keeps
' it in prevSubline and shows buttonEdit; the other constructors only prefill fields. The chosen
' layer passes through selLayer: a constructor or a pay item pick sets it, and it is matched
' against the combo list when the list loads. On losing focus, the offset text is converted to
' decimal feet, then checked as numeric before Add or Edit parses it.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.EditorInput

Public Class formSubLine
    ''' <summary>
    ''' Set only by the constructor that takes a subline; Edit finds it in MLine.SubLines by
    ''' reference to replace it.
    ''' </summary>
    Private prevSubline As classSubLine
    ''' <summary>
    ''' Layer name to preselect; when Nothing, LoadLayers selects the first layer instead.
    ''' </summary>
    Private selLayer As String
    Public Sub New()
        InitializeComponent()
    End Sub

    'Loads the supblines info into the form; with no subline to replace, Apply stays hidden.
    Public Sub New(ByVal name As String, ByVal payitem As PayItemDatabaseCore.Payitem, ByVal offset As Double)
        InitializeComponent()
        textboxName.Text = name
        labelPayItem.Tag = payitem
        labelPayItem.Text = payitem.Attributes.Description
        textboxOffset.Text = offset
    End Sub

    Public Sub New(ByVal subline As classSubLine)
        InitializeComponent()
        prevSubline = subline
        textboxName.Text = subline.Name
        If subline.PayItem IsNot Nothing Then
            labelPayItem.Tag = subline.PayItem
            labelPayItem.Text = subline.PayItem.Attributes.Description
        End If
        ' Assigned before LoadLayers so the subline's saved layer can be matched and preselected.
        selLayer = subline.Layer
        textboxOffset.Text = subline.Offset
        LoadLayers()
        buttonEdit.Visible = True
    End Sub

    Private Sub formSubLine_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadLayers()
    End Sub

    Private Sub LoadLayers()
        Try
            ' A data-bound ComboBox throws if its Items are cleared, so the binding is dropped
            ' first.
            comboBoxLayers.DataSource = Nothing
            comboBoxLayers.Items.Clear()
            comboBoxLayers.DataSource = classUtiles.GetAllLayers
            comboBoxLayers.DisplayMember = "Name"
            If selLayer IsNot Nothing Then
                ' The match ignores case; if nothing matches, the selection stays where binding
                ' left it.
                For Each l As classLayer In comboBoxLayers.Items
                    If String.Equals(l.Name, selLayer, StringComparison.CurrentCultureIgnoreCase) Then
                        comboBoxLayers.SelectedItem = l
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

    Private Sub buttonAdd_Click(sender As Object, e As EventArgs) Handles buttonAdd.Click
        ' Validation runs before Try, so an invalid offset leaves the form open for correction.
        If Not ValidateForm() Then Exit Sub
        Try

            Dim subline As New classSubLine

            selLayer = CType(comboBoxLayers.SelectedItem, classLayer).Name
            'Add subline to mline
            If textboxName.Text IsNot String.Empty Then
                subline.Name = textboxName.Text
            Else
                subline.Name = selLayer
            End If
            If labelPayItem.Tag IsNot Nothing Then
                subline.PayItem = labelPayItem.Tag
            End If
            subline.Layer = selLayer

            subline.Offset = Double.Parse(textboxOffset.Text)
            ' The shared MLine is created on demand, with the name "MLine", so the first subline
            ' has a list to join.
            If formMLine.MLine Is Nothing Then
                formMLine.MLine = New classMLine("MLine")
            End If
            formMLine.MLine.SubLines.Add(subline)
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Throw New Exception($"Error, could not add subline.")

        Finally
            Me.Close()
        End Try
    End Sub

    Private Sub buttonEdit_Click(sender As Object, e As EventArgs) Handles buttonEdit.Click
        If Not ValidateForm() Then Exit Sub
        Try

            Dim subline As New classSubLine

            selLayer = CType(comboBoxLayers.SelectedItem, classLayer).Name
            'Add subline to mline
            If textboxName.Text IsNot String.Empty Then
                subline.Name = textboxName.Text
            Else
                subline.Name = selLayer
            End If
            If labelPayItem.Tag IsNot Nothing Then
                subline.PayItem = labelPayItem.Tag
            End If
            subline.Layer = selLayer

            subline.Offset = Double.Parse(textboxOffset.Text)
            ' The index is read before Remove so the new subline goes into the old slot and order
            ' is kept: editing the second of three gives index 1, remove, insert at 1.
            Dim sublineIndex = formMLine.MLine.SubLines.IndexOf(prevSubline)
            formMLine.MLine.SubLines.Remove(prevSubline)
            formMLine.MLine.SubLines.Insert(sublineIndex, subline)
            Me.DialogResult = DialogResult.OK
        Catch ex As Exception
            Throw New Exception($"Error, could not edit subline.")
        Finally
            Me.Close()
        End Try
    End Sub

    Private Function ValidateForm() As Boolean

        ' An empty or non-numeric offset fails silently; Add and Edit just exit and the form stays
        ' open.
        If textboxOffset.Text Is String.Empty Then
            Return False
        ElseIf Not IsNumeric(textboxOffset.Text) Then
            Return False
        End If

        Return True

    End Function

    Private Sub buttonPayItem_Click(sender As Object, e As EventArgs) Handles buttonPayItem.Click
        Dim pickform As New formPayItemDatabase
        Dim foundLayer As Boolean = False

        pickform.ShowDialog()

        If pickform.DialogResult = DialogResult.OK Then
            labelPayItem.Tag = pickform.SelectedPayItem
            labelPayItem.Text = pickform.SelectedPayItem.Attributes.Description

            ' The pay item's layer replaces the current choice; this match is case-sensitive,
            ' unlike the one in LoadLayers.
            selLayer = pickform.SelectedPayItem.Attributes.Layer

            For Each l As classLayer In comboBoxLayers.Items
                If l.Name = selLayer Then
                    foundLayer = True
                    comboBoxLayers.SelectedItem = l
                End If
            Next

            If Not foundLayer Then
                MessageBox.Show($"Selected payitem's layer not found in drawing.  Please add the layer to the drawing.")
            End If

            ' The layer is locked to the pay item's choice only when a matching layer was
            ' found.
            comboBoxLayers.Enabled = Not foundLayer
        End If
        ' Disposed only after SelectedPayItem has been read.
        pickform.Dispose()

    End Sub
    'Converts offset textbox to decimal when textbox loses focus.
    Private Sub textboxOffset_LostFocus(sender As Object, e As EventArgs) Handles textboxOffset.LostFocus
        Try
            ' The converted text replaces the input, so the later validation and parsing see
            ' decimal feet; if conversion fails, the text is left as typed.
            If textboxOffset.Text IsNot Nothing Then
                textboxOffset.Text = classUtiles.ConvertFeetAndInchesToDecimalFeet(textboxOffset.Text)
            End If
        Catch
            MessageBox.Show("Could not convert feet and inches to decimal feet.", "Error")
        End Try

    End Sub
End Class
