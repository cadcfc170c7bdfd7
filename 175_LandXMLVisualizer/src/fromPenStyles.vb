' Provides a dialog for editing the pen of a named display style: the user picks a style, then its
' colour, weight and dash type, and sees a preview line drawn in a panel. Every edit is written
' back through StyleManager, and the graphics plane on the active tab of the main form is redrawn.
' The Processing flag silences the combo-box change handlers. Load fills all the lists, clears the
' flag and then calls the style-name handler once. That handler sets the three pen combos under
' the flag, then clears it and runs the shared handler a single time, which refreshes the preview
' and applies the style.
Imports LandXMLVisualizer.moduleStyles.Styles

Public Class fromPenStyles

    ''' <summary>
    ''' Starts True so that SelectedIndexChanged events raised while Load assigns the DataSources
    ''' are ignored.
    ''' </summary>
    Private Processing As Boolean = True

    ''' <summary>
    ''' Draws a horizontal line across the middle of the panel with a 10-pixel margin at each end.
    ''' For example, a 200x50 panel gives a line from (10,25) to (190,25).
    ''' </summary>
    Private Sub Panel1_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles StyleDisplayPanel.Paint

        Dim intX1, intX2, intY As Integer
        Dim MyPen As Pen

        intX1 = StyleDisplayPanel.Width
        intY = StyleDisplayPanel.Height

        intX1 = 10
        intY = intY \ 2

        ' intX2 = 10 + Width - 20, which is Width - 10.
        intX2 = intX1 + StyleDisplayPanel.Width - 20

        Dim pntStart As New Point(intX1, intY)
        Dim pntEnd As New Point(intX2, intY)

        MyPen = New Pen(Color.White, 1) With {.DashStyle = Drawing2D.DashStyle.Solid}
        With MyPen
            .Color = Drawing.Color.FromName(ComboBoxColor.SelectedItem.ToString)
            .Width = ComboBoxWeight.SelectedItem
            .DashStyle = ComboBoxDashType.SelectedItem
        End With

        ' Picks a contrasting background: a pen whose RGB is 0,0,0 gets a white panel, and any
        ' other colour gets black. Alpha is not checked.
        With MyPen.Color
            If .R = 0 AndAlso .G = 0 AndAlso .B = 0 Then
                StyleDisplayPanel.BackColor = Color.White
            Else
                StyleDisplayPanel.BackColor = Color.Black
            End If
        End With

        e.Graphics.DrawLine(MyPen, pntStart, pntEnd)
        ' A new pen is built on every paint, so it is released here.
        MyPen.Dispose()

    End Sub

    Private Sub formCustomize_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ComboBoxStyleName.DataSource = LoadStyleList(False)
        ComboBoxColor.DataSource = LoadColors()
        ComboBoxWeight.DataSource = {1, 2, 3, 4, 5, 6, 7, 8, 9}
        ComboBoxDashType.DataSource = System.Enum.GetValues(GetType(System.Drawing.Drawing2D.DashStyle))
        Processing = False

        ' Called by hand after Processing is cleared so that the first style's colour, weight and
        ' dash fill the other combos.
        ComboBoxStyleName_SelectedIndexChanged(New Object, New EventArgs)

    End Sub

    ''' <summary>
    ''' Lists KnownColor names, skipping every name that contains one of the substrings below.
    ''' CompareMethod.Text makes the match case-insensitive. Of the remaining names, it keeps only
    ''' those whose ARGB value is non-zero.
    ''' </summary>
    Private Function LoadColors() As List(Of String)

        Dim e
        Dim Colors As New List(Of String)

        For Each e In System.Enum.GetValues(GetType(System.Drawing.KnownColor))

            'http://msdn.microsoft.com/en-us/library/system.drawing.knowncolor.aspx

            If InStr(e.ToString, "active", CompareMethod.Text) > 0 Then Continue For
            ' The name "Black" itself is kept, while any other name containing "black" is skipped.
            If InStr(e.ToString, "black", CompareMethod.Text) > 0 AndAlso e.ToString <> "Black" Then Continue For
            If InStr(e.ToString, "button", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "gradient", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "menu", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "desk", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "bar", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "text", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "track", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "info", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "trans", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "control", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "highlight", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "window", CompareMethod.Text) > 0 Then Continue For
            If InStr(e.ToString, "workspace", CompareMethod.Text) > 0 Then Continue For

            If Drawing.Color.FromName(e.ToString()).ToArgb <> 0 Then
                Colors.Add(e.ToString)
            End If

        Next

        Return Colors

    End Function

    ''' <summary>
    ''' With AllStyles True, every Styles member name is returned. Otherwise each name is looked up.
    ''' A lookup that succeeds but yields Nothing is logged and skipped. A found style whose
    ''' underlying value is 100 or more is hidden. Names whose lookup fails are still listed. The
    ''' result is sorted alphabetically.
    ''' </summary>
    Private Function LoadStyleList(ByVal AllStyles As Boolean) As List(Of String)

        Dim e
        Dim StyleNames As New List(Of String)
        Dim NextDS As DisplayStyle

        For Each e In System.Enum.GetValues(GetType(moduleStyles.Styles))
            If Not AllStyles Then
                NextDS = New DisplayStyle
                If moduleStyles.StyleManager.GetDisplayStyle(NextDS, e.ToString) Then
                    If NextDS Is Nothing Then
                        WriteLog("Exception in: " & _
                                 System.Reflection.MethodInfo.GetCurrentMethod.Name & _
                                 " Reason: " & _
                                 "Missing style, """ & e.ToString & """.", True)
                        Continue For
                    Else
                        ' For example, a member with value 99 is listed and one with value 100 is
                        ' not.
                        If e.GetHashCode >= 100 Then Continue For
                    End If
                End If
            End If
            StyleNames.Add(e.ToString)
        Next

        StyleNames.Sort()

        Return StyleNames

    End Function

    Private Sub ComboBox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBoxColor.SelectedIndexChanged, ComboBoxDashType.SelectedIndexChanged, ComboBoxWeight.SelectedIndexChanged

        ' Skipped while a style is being loaded, so each of the three combo assignments does not
        ' trigger a refresh and apply.
        If Processing Then Exit Sub

        Dim MyPen As Pen

        MyPen = New Pen(Color.White, 1) With {.DashStyle = Drawing2D.DashStyle.Solid}
        With MyPen
            .Color = Drawing.Color.FromName(ComboBoxColor.SelectedItem)
            .Width = ComboBoxWeight.SelectedItem
            .DashStyle = ComboBoxDashType.SelectedItem
        End With
        MyPen.Dispose()

        ' Refresh triggers the Paint handler, which rebuilds the preview from the current
        ' selections.
        StyleDisplayPanel.Refresh()

        ApplyChanges()

    End Sub

    ''' <summary>
    ''' Sets Processing before the three assignments so that the shared handler does not run on
    ''' partly updated values. Any exception from the lookup is discarded, and the flag is still
    ''' reset before the single call to the shared handler.
    ''' </summary>
    Private Sub ComboBoxStyleName_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBoxStyleName.SelectedIndexChanged

        If Processing Then Exit Sub
        Processing = True

        Try
            Dim DS As DisplayStyle = Nothing

            If moduleStyles.StyleManager.GetDisplayStyle(DS, ComboBoxStyleName.SelectedItem.ToString) Then
                ComboBoxColor.SelectedItem = DS.StyleColor.Name
                ComboBoxWeight.SelectedItem = DS.StyleWeight
                ComboBoxDashType.SelectedItem = DS.PenDashStyle
            End If

        Catch ex As Exception

        End Try

        Processing = False
        ComboBox_SelectedIndexChanged(New Object, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' Builds a new DisplayStyle from the four current selections and adds or replaces it in
    ''' StyleManager under the selected name. It then redraws only the plan, profile or section
    ''' plane whose tab is selected, so the other views are not redrawn here. Any failure is logged.
    ''' </summary>
    Private Sub ApplyChanges()

        Try

            Dim DS As DisplayStyle

            Dim strName As String = ComboBoxStyleName.SelectedItem
            Dim nextColor As Color = Drawing.Color.FromName(ComboBoxColor.SelectedItem)
            ' The selected items are Objects, so they are converted implicitly to String, Integer
            ' and DashStyle.
            Dim nextWeight As Integer = ComboBoxWeight.SelectedItem
            Dim nextDash As Drawing2D.DashStyle = ComboBoxDashType.SelectedItem

            DS = New DisplayStyle(strName, nextColor, nextWeight, nextDash)

            moduleStyles.StyleManager.AddReplaceDisplayStyle(DS)

            Dim frmMain As formMain = moduleMain.frmMain

            If frmMain.TabControlMain.SelectedTab Is frmMain.TabPagePlanView Then
                frmMain.GraphicsPlanePlanView.RedrawAll()
            ElseIf frmMain.TabControlMain.SelectedTab Is frmMain.TabPageProvileView Then
                frmMain.GraphicsPlaneProfileView.RedrawAll()
            ElseIf frmMain.TabControlMain.SelectedTab Is frmMain.TabPageSectionView Then
                frmMain.GraphicsPlaneSectionView.RedrawAll()
            End If

            frmMain = Nothing

        Catch ex As Exception

            WriteLog("Exception in: " & _
                     System.Reflection.MethodInfo.GetCurrentMethod.Name & _
                     " Reason: " & _
                     ex.Message, True)

        End Try

    End Sub

    Private Sub ButtonDone_Click(sender As System.Object, e As System.EventArgs) Handles ButtonDone.Click
        Me.Close()
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ShowAllStyles.CheckedChanged
        ' Rebinds the style names, listing every enum member when the box is checked and the
        ' filtered list otherwise.
        ComboBoxStyleName.DataSource = LoadStyleList(ShowAllStyles.Checked)
    End Sub

End Class
