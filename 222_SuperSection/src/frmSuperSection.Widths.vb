''' <summary>
''' The width between the outer beams and the suggested drawing scale, which the form works out from its own fields.
''' </summary>
Partial Class frmSuperSection

    ''' <summary>
    ''' The distance from the left to the right outer beam: coping to coping less the two beam offsets (each measured
    ''' from its coping). A side's coping lies at its coping distance from the PGL, or, with none, at its gutter and
    ''' beyond the traffic railing's width and coping offset, as the drawing places it.
    ''' </summary>
    Private Function GetBeamToBeamWidth() As Double
        Return CopingDistance(txtLeftCoping, txtLeftCurb, cboxLeftTrafficBarrier) +
            CopingDistance(txtRightCoping, txtRightCurb, cboxRightTrafficBarrier) -
            Val(txtLeftBeamOffset.Text) - Val(txtRightBeamOffset.Text)
    End Function

    Private Function CopingDistance(coping As TextBox, gutter As TextBox, railing As ComboBox) As Double
        If Val(coping.Text) <> 0 Then Return Val(coping.Text)
        Dim distance As Double = Val(gutter.Text)
        If ssSettings IsNot Nothing AndAlso ssSettings.SuperSectionSettingsDeckStandardsField IsNot Nothing AndAlso
                ssSettings.SuperSectionSettingsDeckStandardsField.TrafficBarriers IsNot Nothing Then
            For Each barrier As Barrier In ssSettings.SuperSectionSettingsDeckStandardsField.TrafficBarriers
                If String.Equals(barrier.Label, CStr(railing.SelectedItem), StringComparison.OrdinalIgnoreCase) Then
                    distance += barrier.Width + barrier.CopingOffset
                End If
            Next
        End If
        Return distance
    End Function

    ''' <summary>
    ''' Selects the first scale in the settings' list at which the whole section, coping to coping, fits the sheet width
    ''' (the width divided by the scale factor); where none does, the last.
    ''' </summary>
    Private Sub setSuggestedScale()
        Dim options As SuperSectionSettingsDrawingOptions = If(ssSettings Is Nothing, Nothing, ssSettings.SuperSectionSettingsDrawingOptionsField)
        If options Is Nothing OrElse options.TextScales Is Nothing OrElse options.TextScales.Length = 0 Then Return
        Dim width As Double = CopingDistance(txtLeftCoping, txtLeftCurb, cboxLeftTrafficBarrier) +
            CopingDistance(txtRightCoping, txtRightCurb, cboxRightTrafficBarrier)
        For Each scale As SuperSectionSettingsDrawingOptionsTextScalesScale In options.TextScales
            If scale.ScaleFactor > 0 AndAlso width / scale.ScaleFactor <= options.SheetWidth Then
                cboxScale.SelectedItem = scale
                Return
            End If
        Next
        cboxScale.SelectedItem = options.TextScales(options.TextScales.Length - 1)
    End Sub

End Class
