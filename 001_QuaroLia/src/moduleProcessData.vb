''' <summary>
''' Walks the loaded InRoads data and passes every point and component it finds to ProcessPoint or
''' ProcessComponent, together with a " -&gt; " separated path string. The walk covers either the
''' categories of the first template library or, when there is no library object at all, the
''' template drops of the first roadway designer's corridors. ProcessDataIRDITL is the entry point:
''' it raises the Processing flag, shows the cancel button and section progress bar, and suspends
''' redraw of three list views, then restores all of them after the walk. RecurseCategories and
''' RecurseCorridor share the form's progress controls, call Application.DoEvents to keep the form
''' responsive, and poll AppProperties.StopProcessing so a cancel ends the walk part-way, after
''' which each method hides the controls it showed.
''' </summary>
Module moduleProcessData
    Public Sub ProcessDataIRDITL(ByVal filename As String)
        'If the IRD/ITL file contains Library information, process the library information
        'else process corridors


        Try
            ' Cleared again after the outer Try, so it stays True for the whole walk, including
            ' while any library or corridor content is processed.
            AppProperties.Processing = True

            With AppProperties.Form
                ' The cancel button is enabled and shown only for the duration of this call; the
                ' closing block after the Try hides it again.
                .ButtonCancelInputProcessing.Enabled = True
                .ButtonCancelInputProcessing.Visible = True
                .ToolStripProgressSections.Visible = True

                'controls to make visible during processing:
                '   progress bar sections
                '   progress bar category
                '   progress bar sub category
                '   progress bar for changes
                '   progress bar for point parts
                '   progress bar for component (complex and simple) parts

                'prepare lists/treeview for mass entry
                .ListViewChangeList.BeginUpdate()
                ' These BeginUpdate calls, together with the one above, are matched by EndUpdate
                ' calls placed after the outer Try, so redraw is resumed even when processing
                ' exits early, is cancelled, or throws.
                .ListViewPointExceptions.BeginUpdate()
                .ListViewComponentExceptions.BeginUpdate()
            End With

            'check if project contains library, and process library 
            'or contains corridor and process corridor.

            If Not InRoadsData.TemplateLibrary Is Nothing Then
                ' Check to see if the input file contains Libraries
                If InRoadsData.TemplateLibrary(0).Category Is Nothing Then
                    ' Exit Try jumps straight to the cleanup code, so a library with no categories
                    ' is not treated as a reason to look for corridors; the corridor branch is
                    ' taken only when TemplateLibrary itself is Nothing.
                    Exit Try
                ElseIf InRoadsData.TemplateLibrary(0).Category.Count <= 0 Then
                    Exit Try
                End If

                'prepare progress control for sections.
                With AppProperties.Form.ToolStripProgressSections
                    .Value = 0
                    ' One section step per top-level category of the first library; only
                    ' TemplateLibrary(0) is ever read.
                    .Maximum = InRoadsData.TemplateLibrary(0).Category.Count
                End With
                For Each TemplateLibraryIRDITLCategory As Category In InRoadsData.TemplateLibrary(0).Category
                    Try
                        If AppProperties.StopProcessing = True Then Exit For

                        Dim ObjectName As String = "Unnamed"
                        If Trim(TemplateLibraryIRDITLCategory.name) <> "" Then
                            ObjectName = TemplateLibraryIRDITLCategory.name
                        End If

                        AppProperties.Form.ToolStripStatusLabel1.Text = "Processing Category " & """" & ObjectName & """"

                        With AppProperties.Form.ToolStripProgressSections
                            ' Increment clamps to the bar's range, so from 0 the -1 leaves 0 and
                            ' the +2 gives 2, and each later pass adds a net 1. With Maximum 3 the
                            ' value goes 2, 3, 3, so the bar is hidden while the second category
                            ' is being processed.
                            .Increment(-1)
                            .Increment(2)
                            If .Value >= .Maximum Then
                                .Visible = False
                            End If
                        End With
                        ' Lets the form repaint and handle pending input before the category is
                        ' walked; StopProcessing is checked at the top of each pass.
                        Application.DoEvents()

                        ' Top-level categories start with an empty path, so the root category's
                        ' own name never appears in the path. Root "Roads" with sub-category
                        ' "Urban" and template "T1" gives " -> Urban -> T1".
                        RecurseCategories(TemplateLibraryIRDITLCategory, "")
                    Catch ex As Exception
                        ' A failure in one category is logged and the loop moves on to the next
                        ' category.
                        AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End Try
                Next
                If AppProperties.StopProcessing = True Then Exit Try
            Else
                'Ok, this file doesn't contain Libraries, check to see if it 
                'containes corridors.
                If Not InRoadsData.RoadwayDesigner(0).Corridor Is Nothing Then
                    ' If RoadwayDesigner itself is Nothing, the indexing just above throws; the
                    ' outer Catch logs that and cleanup still runs.
                    If InRoadsData.RoadwayDesigner(0).Corridor.Count > 0 Then
                        'The input file contains corridors, process them
                        'prepare progress control for sections.
                        With AppProperties.Form.ToolStripProgressSections
                            .Value = 0
                            .Maximum = InRoadsData.RoadwayDesigner(0).Corridor.Count
                        End With

                        For Each RoadwayDesignerCorridor As InRoadsRoadwayDesignerCorridor In _
                                InRoadsData.RoadwayDesigner(0).Corridor
                            ' Cancel is checked before the inner Try here, and Exit Try leaves
                            ' both the loop and the outer Try at once, going straight to cleanup.
                            If AppProperties.StopProcessing = True Then Exit Try
                            Try
                                Dim ObjectName As String = "Unnamed"
                                If Trim(RoadwayDesignerCorridor.name) <> "" Then
                                    ObjectName = RoadwayDesignerCorridor.name
                                End If

                                AppProperties.Form.ToolStripStatusLabel1.Text = "Processing Corridor " & """" _
                                    & ObjectName & """"

                                With AppProperties.Form.ToolStripProgressSections
                                    .Increment(-1)
                                    .Increment(2)

                                    If .Value >= .Maximum Then
                                        .Visible = False
                                    End If
                                End With

                                Application.DoEvents()

                                ' Unlike categories, the corridor's own name, or "Unnamed", is the
                                ' root of the path, giving paths such as "Main -> TemplateName".
                                RecurseCorridor(RoadwayDesignerCorridor, ObjectName)

                            Catch ex As Exception
                                AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                            End Try
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            ' Every exception ends up here or in an inner Catch, so the cleanup that follows
            ' always runs.
            AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try

        ' Both outcomes reach this point, a finished walk and a cancelled one; the log records
        ' only the cancel case.
        AppProperties.Processing = False
        If AppProperties.StopProcessing Then
            AppProperties.Add2Log("Processing aborted. Canceled by user.")
        End If

        'Processing ends, change visibility of form controls
        'hide all controls that are used for displaying processing progress
        'progress bar sections
        'progress bar category
        'progress bar sub category
        'progress bar for changes
        'progress bar for point parts
        'progress bar for component (complex and simple) parts
        With AppProperties.Form
            ' Hides every progress control that either walk may have shown, including the
            ' sub-category bar, which the recursive methods never hide themselves.
            .ToolStripStatusLabelSubCategories.Visible = False
            .ToolStripProgressSubCategories.Visible = False
            .ButtonCancelInputProcessing.Visible = False
            .ToolStripProgressSections.Visible = False
            .ToolStripProgressBarParts.Visible = False
            .ToolStripStatusLabelPartType.Visible = False
            .ToolStripProgressSubCategories.Visible = False
            .ToolStripStatusLabelSubCategories.Visible = False

            ' Pairs with the BeginUpdate calls made before the walk.
            .ListViewChangeList.EndUpdate()
            .ListViewPointExceptions.EndUpdate()
            .ListViewComponentExceptions.EndUpdate()
            .ToolStripStatusLabel1.AutoSize = True
        End With
    End Sub


    ''' <summary>
    ''' Walks depth first. Each sub-category is fully handled, including its own templates, before
    ''' the next sibling, and this category's own templates come after all its sub-categories. The
    ''' sub-category bar is shared by every level: a child that has its own sub-categories resets
    ''' Value and Maximum, so after it returns the bar shows the deeper level's progress.
    ''' </summary>
    Private Sub RecurseCategories(ByVal Cat As Category, ByVal CurrentPath As String)
        Dim Path2Cat As String = ""
        If Not Cat.Category1 Is Nothing Then
            If Cat.Category1.Count > 0 Then
                AppProperties.Form.ToolStripStatusLabelSubCategories.Visible = True
                With AppProperties.Form.ToolStripProgressSubCategories
                    .Value = 0
                    .Maximum = Cat.Category1.Count
                    .Visible = True
                End With
                For Each SubCat As Category In Cat.Category1
                    ' The path is built from the parent's path, so the depth of the category tree
                    ' is kept in the path string.
                    Path2Cat = CurrentPath & " -> " & SubCat.name
                    Application.DoEvents()
                    ' Skips the remaining siblings and this category's templates. The parent sees
                    ' StopProcessing on its next check and unwinds the same way.
                    If AppProperties.StopProcessing = True Then GoTo ResetControls
                    AppProperties.Form.ToolStripStatusLabelSubCategories.Text = "Sub-Category " & """" & SubCat.name & """"
                    With AppProperties.Form.ToolStripProgressSubCategories
                        .Increment(-1)
                        .Increment(2)
                    End With
                    Application.DoEvents()
                    RecurseCategories(SubCat, Path2Cat)
                Next
            End If
        End If
        Application.DoEvents()
        ' This check follows the sub-category loop, so a cancel raised during the last child still
        ' prevents this category's templates from being processed.
        If AppProperties.StopProcessing = True Then
            GoTo ResetControls
        Else
            'process templates in category and messages
            If Not Cat.Template Is Nothing Then
                If Cat.Template.Count > 0 Then
                    With AppProperties.Form
                        .ToolStripStatusLabelTemplateOrTemplateDrop.Text = "Templates"
                        .ToolStripStatusLabelTemplateOrTemplateDrop.Visible = True
                        ' Starts at 1, and each template adds 1 with clamping, so with 3 templates
                        ' the value reads 2, 3, 3.
                        .ToolStripProgressBarTemplateOrTemplateDrop.Value = 1
                        .ToolStripProgressBarTemplateOrTemplateDrop.Maximum = Cat.Template.Count
                        .ToolStripProgressBarTemplateOrTemplateDrop.Visible = True
                    End With
                    For Each Templ As CategoryTemplate In Cat.Template
                        ' The template name is appended to the category path; the same path string
                        ' is used for both the points and the components of this template.
                        Path2Cat = CurrentPath & " -> " & Templ.name
                        If AppProperties.StopProcessing = True Then Exit For

                        AppProperties.Form.ToolStripProgressBarTemplateOrTemplateDrop.Increment(1)

                        If Not Templ.Points Is Nothing Then
                            If Templ.Points.Count > 0 Then
                                With AppProperties.Form
                                    ' One parts bar is reused for points and then for components,
                                    ' so it is reset for each list of each template.
                                    .ToolStripProgressBarParts.Value = 0
                                    .ToolStripProgressBarParts.Maximum = Templ.Points.Count
                                    .ToolStripProgressBarParts.Visible = True
                                    .ToolStripStatusLabelPartType.Visible = True
                                End With
                                AppProperties.Form.ToolStripStatusLabelPartType.Text = "Points"
                                Application.DoEvents()
                                For Each Pnt As CategoryTemplatePointsPoint In Templ.Points
                                    If AppProperties.StopProcessing = True Then GoTo ResetControls
                                    Try
                                        ' The same clamped -1/+2 pattern as the section bar: the
                                        ' first part shows 2, and the bar reaches Maximum one item
                                        ' early.
                                        AppProperties.Form.ToolStripProgressBarParts.Increment(-1)
                                        AppProperties.Form.ToolStripProgressBarParts.Increment(2)
                                        ProcessPoint(Pnt, Path2Cat)
                                    Catch ex As Exception
                                        ' A failing point is logged and the next point is still
                                        ' processed.
                                        AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                    End Try
                                Next
                            End If
                        End If
                        ' Checked between the points and the components so a cancel during the
                        ' points skips the components.
                        If AppProperties.StopProcessing = True Then Exit For
                        If Not Templ.Components Is Nothing Then
                            If Templ.Components.Count > 0 Then
                                With AppProperties.Form
                                    .ToolStripProgressBarParts.Value = 0
                                    .ToolStripProgressBarParts.Maximum = Templ.Components.Count
                                    .ToolStripProgressBarParts.Visible = True
                                    .ToolStripStatusLabelPartType.Visible = True
                                End With
                                AppProperties.Form.ToolStripStatusLabelPartType.Text = "Components"
                                Application.DoEvents()
                                For Each Comp As CategoryTemplateComponentsComponent In Templ.Components
                                    If AppProperties.StopProcessing = True Then GoTo ResetControls
                                    Try
                                        AppProperties.Form.ToolStripProgressBarParts.Increment(-1)
                                        AppProperties.Form.ToolStripProgressBarParts.Increment(2)
                                        ProcessComponent(Comp, Path2Cat)
                                    Catch ex As Exception
                                        ' A failing component is logged and the next component is
                                        ' still processed.
                                        AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                    End Try
                                Next
                                If AppProperties.StopProcessing = True Then Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If

' Reached both by falling through and by GoTo on cancel. Because it runs at the end of every
' recursive call, a returning child hides these controls; the parent shows them again only when it
' has templates of its own.
ResetControls:
        'processing Template and reset visibility of controls
        With AppProperties.Form
            ' disable and make not visible the controls used for Template or Template Drop processing
            .ToolStripStatusLabelTemplateOrTemplateDrop.Visible = False
            .ToolStripProgressBarTemplateOrTemplateDrop.Visible = False
            .ToolStripProgressBarParts.Visible = False
            .ToolStripStatusLabelPartType.Visible = False
        End With
    End Sub

    ''' <summary>
    ''' Processes only the first template of each template drop, in drop order, points before
    ''' components, with paths rooted at the corridor name. If a drop has no template, the
    ''' Template(0) access throws and the caller's Catch logs it, which also skips the corridor's
    ''' remaining drops and this method's reset of the controls.
    ''' </summary>
    Private Sub RecurseCorridor(ByVal Cor As InRoadsRoadwayDesignerCorridor, ByVal CurrentPath As String)
        Dim Path2Corridor As String = ""

        If Not Cor.TemplateDrop Is Nothing Then
            If Cor.TemplateDrop.Count > 0 Then
                With AppProperties.Form
                    .ToolStripStatusLabelTemplateOrTemplateDrop.Text = "Drops"
                    .ToolStripStatusLabelTemplateOrTemplateDrop.Visible = True
                    ' Same scheme as for category templates: starts at 1, adds 1 per drop, and
                    ' clamps at the drop count.
                    .ToolStripProgressBarTemplateOrTemplateDrop.Value = 1
                    .ToolStripProgressBarTemplateOrTemplateDrop.Maximum = Cor.TemplateDrop.Count
                    .ToolStripProgressBarTemplateOrTemplateDrop.Visible = True
                End With
                For Each Drop4Corridor As InRoadsRoadwayDesignerCorridorTemplateDrop In Cor.TemplateDrop
                    Application.DoEvents()
                    If AppProperties.StopProcessing = True Then Exit For

                    AppProperties.Form.ToolStripProgressBarTemplateOrTemplateDrop.Increment(1)
                    ' Only the name of the drop's first template is added, so two drops of the
                    ' same template produce identical paths.
                    Path2Corridor = CurrentPath & " -> " & Drop4Corridor.Template(0).name

                    If Not Drop4Corridor.Template(0).Points Is Nothing Then
                        If Drop4Corridor.Template(0).Points.Count > 0 Then
                            With AppProperties.Form
                                ' Reset for each drop because the parts bar is shared between the
                                ' points list and the components list.
                                .ToolStripProgressBarParts.Value = 0
                                .ToolStripProgressBarParts.Maximum = Drop4Corridor.Template(0).Points.Count
                                .ToolStripProgressBarParts.Visible = True
                                .ToolStripStatusLabelPartType.Visible = True
                            End With
                            AppProperties.Form.ToolStripStatusLabelPartType.Text = "Points"
                            For Each Pnt As PointsPoint In Drop4Corridor.Template(0).Points
                                Application.DoEvents()
                                ' Jumps past the rest of the drops to the reset block, which lies
                                ' inside the same If, so the controls are hidden on cancel too.
                                If AppProperties.StopProcessing = True Then GoTo ResetControls
                                Try
                                    ' Net +1 per point with clamping, as in the other progress
                                    ' loops.
                                    AppProperties.Form.ToolStripProgressBarParts.Increment(-1)
                                    AppProperties.Form.ToolStripProgressBarParts.Increment(2)
                                    ' The point and component types here differ from the library
                                    ' types, so ProcessPoint and ProcessComponent are called for
                                    ' both kinds of input.
                                    ProcessPoint(Pnt, Path2Corridor)
                                Catch ex As Exception
                                    AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                End Try
                            Next
                        End If
                    End If
                    Application.DoEvents()
                    ' Checked between the points and the components so a cancel skips the
                    ' components of this drop.
                    If AppProperties.StopProcessing = True Then Exit For
                    If Not Drop4Corridor.Template(0).Components Is Nothing Then
                        If Drop4Corridor.Template(0).Components.Count > 0 Then
                            With AppProperties.Form
                                .ToolStripProgressBarParts.Value = 0
                                .ToolStripProgressBarParts.Maximum = Drop4Corridor.Template(0).Components.Count
                                .ToolStripProgressBarParts.Visible = True
                                .ToolStripStatusLabelPartType.Visible = True
                            End With
                            AppProperties.Form.ToolStripStatusLabelPartType.Text = "Components"
                            For Each Comp As ComponentsComponent In Drop4Corridor.Template(0).Components
                                Application.DoEvents()
                                If AppProperties.StopProcessing = True Then GoTo ResetControls
                                Try
                                    AppProperties.Form.ToolStripProgressBarParts.Increment(-1)
                                    AppProperties.Form.ToolStripProgressBarParts.Increment(2)
                                    ' Exceptions from one component are logged without stopping
                                    ' the remaining components.
                                    ProcessComponent(Comp, Path2Corridor)
                                Catch ex As Exception
                                    AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                                End Try
                            Next
                            Application.DoEvents()
                            If AppProperties.StopProcessing = True Then Exit For
                        End If
                    End If
                Next

' Reached after the last drop, on Exit For, or on a cancel GoTo. It sits inside the If, so a
' corridor with no drops leaves the controls as they were.
ResetControls:
                'process drops and reset visibility of controls
                'disable and make not visible the controls used for Template or Drop processing
                With AppProperties.Form
                    .ToolStripStatusLabelTemplateOrTemplateDrop.Visible = False
                    .ToolStripProgressBarTemplateOrTemplateDrop.Visible = False
                    .ToolStripProgressBarParts.Visible = False
                    .ToolStripStatusLabelPartType.Visible = False
                End With
            End If
        End If
    End Sub

End Module
