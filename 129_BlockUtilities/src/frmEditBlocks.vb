''' <summary>
''' Batch-edits the block library rows that are checked in the main form's list view. On load, the
''' controls are filled from the first checked row: column 1 holds the annotative flag, column 4 the
''' scale and column 5 the rotation. Each check box enables its own field. OK writes only the
''' enabled fields back to every checked row and then closes, while Cancel closes without writing
''' anything. A scale or rotation field holding the text "Graphics" is not written.
''' </summary>
Public Class frmEditBlocks
    Private Sub frmEditBlocks_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Item(0) needs at least one checked row; with none checked, this throws.
        Dim lt As ListViewItem = modMain.frmMain.ListViewBlockLibrary.CheckedItems.Item(0)
        ' Any value other than "true", in any letter case, selects the second combo entry.
        If lt.SubItems.Item(1).Text.ToLower = "true" Then
            ComboBoxAnnotative.SelectedItem = ComboBoxAnnotative.Items.Item(0)
        Else
            ComboBoxAnnotative.SelectedItem = ComboBoxAnnotative.Items.Item(1)
        End If

        TextBoxScale.Text = lt.SubItems.Item(4).Text
        TextBoxRotation.Text = lt.SubItems.Item(5).Text
    End Sub

    Private Sub CheckBoxScale_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxScale.CheckedChanged
        TextBoxScale.Enabled = CheckBoxScale.Checked
        If CheckBoxScale.Checked Then
            ' Checking the box fills in a default value, and unchecking it puts back the
            ' "Graphics" marker.
            TextBoxScale.Text = "1.0000"
        Else
            TextBoxScale.Text = "Graphics"
        End If

    End Sub
    Private Sub CheckBoxRotation_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxRotation.CheckedChanged
        TextBoxRotation.Enabled = CheckBoxRotation.Checked
        If CheckBoxRotation.Checked Then
            TextBoxRotation.Text = "0.0000"
        Else
            TextBoxRotation.Text = "Graphics"
        End If

    End Sub

    Private Sub CheckBoxAnnotative_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxAnnotative.CheckedChanged
        ComboBoxAnnotative.Enabled = CheckBoxAnnotative.Checked
    End Sub

    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOK.Click
        For Each lt As ListViewItem In modMain.frmMain.ListViewBlockLibrary.CheckedItems
            If CheckBoxAnnotative.Checked Then
                lt.SubItems.Item(1).Text = ComboBoxAnnotative.SelectedItem
            End If

            If CheckBoxRotation.Checked Then
                If Not TextBoxRotation.Text = "Graphics" Then
                    Try
                        ' Val reads leading numeric text and returns 0 for non-numeric input, so
                        ' "abc" is written as "0.0000" rather than reaching the Catch, and
                        ' "12.5deg" becomes "12.5000".
                        Dim d As Double = Val(TextBoxRotation.Text)
                        lt.SubItems.Item(5).Text = Val(TextBoxRotation.Text).ToString("0.0000")
                    Catch ex As Exception
                        lt.SubItems.Item(5).Text = "Graphics"
                    End Try
                End If
            End If
            If CheckBoxScale.Checked Then
                If Not TextBoxScale.Text = "Graphics" Then
                    Try
                        ' Zero or negative scales are ignored, including non-numeric text that Val
                        ' reads as 0, so the row keeps its previous scale.
                        If Val(TextBoxScale.Text) > 0 Then
                            lt.SubItems.Item(4).Text = Val(TextBoxScale.Text).ToString("0.0000")
                        End If
                    Catch ex As Exception
                        lt.SubItems.Item(4).Text = "Graphics"
                    End Try
                End If
            End If

        Next
        Me.Close()
    End Sub

    Private Sub ButtonCANCEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCANCEL.Click
        Me.Close()
    End Sub
End Class
