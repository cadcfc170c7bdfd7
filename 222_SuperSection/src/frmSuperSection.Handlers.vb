''' <summary>
''' The option boxes' and "..." buttons' handlers and the right girder boxes' hover handlers, which the form's controls
''' raise and no other file handled.
''' </summary>
Partial Class frmSuperSection

    ''' <summary>
    ''' Sub New calls this once without arguments to set the initial screen state, so both are optional.
    ''' </summary>
    Private Sub cbFlatSlab_CheckedChanged(Optional sender As Object = Nothing, Optional e As EventArgs = Nothing) Handles cbFlatSlab.CheckedChanged
        SetBeamTabControls()
        SetReinforcingTabControls()
        dataHasChanged = True
    End Sub

    Private Sub cbDrawDiaphragmConcrete_CheckedChanged(sender As Object, e As EventArgs) Handles cbDrawDiaphragmConcrete.CheckedChanged
        SetReinforcingTabControls()
        dataHasChanged = True
    End Sub

    Private Sub rbDistributionSpacing_CheckedChanged(sender As Object, e As EventArgs) Handles rbDistributionUniformSpacing.CheckedChanged, rbDistributionProportionalSpacing.CheckedChanged
        SetReinforcingTabControls()
        dataHasChanged = True
    End Sub

    ''' <summary>These options are read only when the data is saved or drawn.</summary>
    Private Sub drawOption_CheckedChanged(sender As Object, e As EventArgs) Handles cbBeamDimensions.CheckedChanged, cbCantileverBars.CheckedChanged,
            cbDeckDimensions.CheckedChanged, cbDiaprhagmType.CheckedChanged, cbDrawBeam.CheckedChanged,
            rbLongitudinalBarSpacing.CheckedChanged, rbLongitudinalNumberOfBars.CheckedChanged
        dataHasChanged = True
    End Sub

    Private Sub btnSeedFile_Click(sender As Object, e As EventArgs) Handles btnSeedFile.Click
        BrowseForFile(txtSeedFile, "Seed File", "Design File (*.dgn)|*.dgn")
    End Sub

    Private Sub btnUserConfig_Click(sender As Object, e As EventArgs) Handles btnUserConfig.Click
        BrowseForFile(txtUserConfig, "User Configuration", "User Configuration (*.ucf)|*.ucf")
    End Sub

    Private Sub mtnUstationLocation_Click(sender As Object, e As EventArgs) Handles mtnUstationLocation.Click
        BrowseForFile(txtUstation, "MicroStation", "ustation.exe|ustation.exe")
    End Sub

    ''' <summary>A cancelled dialog leaves the box as it was.</summary>
    Private Sub BrowseForFile(box As TextBox, title As String, filter As String)
        Using dialog As New OpenFileDialog
            dialog.Title = title
            dialog.Filter = filter
            If box.Text <> "" Then dialog.FileName = box.Text
            If dialog.ShowDialog() = DialogResult.OK Then box.Text = dialog.FileName
        End Using
    End Sub

    ''' <summary>True when the box holds a whole number of at least minimum.</summary>
    Private Function validateMinInteger(box As TextBox, minimum As Integer) As Boolean
        Dim value As Integer
        Return Integer.TryParse(box.Text.Trim(), value) AndAlso value >= minimum
    End Function

    Private Sub txtRightGirder_MouseHover(sender As Object, e As EventArgs) Handles txtRightTopFlangeWidth.MouseHover, txtRightTopFlangeThickness.MouseHover,
            txtRightBottomFlangeWidth.MouseHover, txtRightBottomFlangeThickness.MouseHover
        showToolTip(CType(sender, Control))
    End Sub

    Private Sub txtRightGirder_MouseLeave(sender As Object, e As EventArgs) Handles txtRightTopFlangeWidth.MouseLeave, txtRightTopFlangeThickness.MouseLeave,
            txtRightBottomFlangeWidth.MouseLeave, txtRightBottomFlangeThickness.MouseLeave
        clearToolTip()
    End Sub

End Class
