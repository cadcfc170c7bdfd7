''' <summary>
''' Builds a grid of component names against the materials that each template library file gives
''' them. The main routine resets the module state, adds one column per library, reads each library
''' and walks its categories. Every template component found is filed under its name and the index
''' of the library being read. The collected data is then laid out one row per material position.
''' The sorted list, library index and counter are shared by all three methods, so they are valid
''' only while the main routine runs.
''' </summary>
Module moduleProcessTemplateLibaryComponents
    Dim slComponents As New SortedList
    Dim materials As List(Of List(Of String))
    Dim ilibrary As Integer = 0
    Dim iTotalComponents As Integer = 0

    Public Sub ProcessTemplateLibraryComponents()
        Try
            ' State from an earlier run is cleared so that materials and counts do not carry over
            ' between runs.
            slComponents = New SortedList

            ilibrary = 0
            iTotalComponents = 0

            'Set up column for Component Name
            moduleMain.AppProperties.Form.ListViewComponentNames.Columns.Clear()
            Dim col As ColumnHeader
            col = moduleMain.AppProperties.Form.ListViewComponentNames.Columns.Add("Component Name")
            col.Width = 200

            'Set up column for each library
            For Each [lib] In moduleMain.AppProperties.Form.ListBoxLibraryFileList.Items
                col = moduleMain.AppProperties.Form.ListViewComponentNames.Columns.Add(System.IO.Path.GetFileNameWithoutExtension([lib]) & " Material")
                col.Width = 200

                Dim UnApprovedItl As New InRoads
                UnApprovedItl = UnApprovedItl.read([lib])
                If Not UnApprovedItl Is Nothing Then
                    ' Only the first template library in each file is walked.
                    For Each cat In UnApprovedItl.TemplateLibrary(0).Category
                        RecurseCategories(cat)
                    Next
                End If
                ' The index advances even when the read returns Nothing, which keeps each
                ' library's materials under its own column.
                ilibrary = ilibrary + 1
            Next

            'Fill listview
            moduleMain.AppProperties.Form.ListViewComponentNames.Items.Clear()
            Dim entry As DictionaryEntry
            Dim lentries As List(Of List(Of String))
            For Each item As Object In slComponents
                entry = DirectCast(item, DictionaryEntry)
                lentries = DirectCast(entry.Value, List(Of List(Of String)))

                Dim lstr As List(Of String)
                Dim ientries As Integer = 0
                ' The row count for a component is its longest material list across the libraries.
                ' For example, materials A and B in the first library and C in the second give two
                ' rows: name, A, C and then name, B, blank.
                For Each lstr In lentries
                    If lstr.Count > ientries Then
                        ientries = lstr.Count
                    End If
                Next
                For i As Integer = 0 To ientries - 1
                    Dim lvItem As New ListViewItem
                    ' The row index is appended to the component name so that each row of one
                    ' component gets its own key.
                    lvItem.Name = entry.Key & i.ToString
                    lvItem.Text = entry.Key
                    For Each lstr In lentries
                        If lstr.Count - 1 >= i Then
                            lvItem.SubItems.Add(lstr.Item(i))
                        Else
                            lvItem.SubItems.Add("")
                        End If
                    Next
                    moduleMain.AppProperties.Form.ListViewComponentNames.Items.Add(lvItem)
                Next
            Next

            ' The total counts every component visited, including repeated names.
            moduleMain.AppProperties.Form.ToolStripStatusLabel1.Text = "Ready - " & iTotalComponents.ToString & " processed."
        Catch ex As Exception
            ' Any failure ends the run and is only logged, and the list view keeps whatever rows
            ' were already added.
            moduleMain.AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub




    Private Sub RecurseCategories(Cat As Category)
        If Not Cat.Category1 Is Nothing Then
            ' Child categories are visited before the category's own templates.
            For Each childCat In Cat.Category1
                RecurseCategories(childCat)
            Next
        End If
        If Not Cat.Template Is Nothing Then
            For Each catTemplate As CategoryTemplate In Cat.Template
                If Not catTemplate.Components Is Nothing Then
                    For Each templateComponent As CategoryTemplateComponentsComponent In catTemplate.Components
                        ProcessComponent(templateComponent)
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub ProcessComponent(comp As CategoryTemplateComponentsComponent)
        iTotalComponents = iTotalComponents + 1

        ' A new name gets one empty list per library in the file list, so the current library
        ' index can be used directly. This depends on the file list staying the same during a run.
        If Not slComponents.Contains(comp.name) Then
            materials = New List(Of List(Of String))
            For Each [lib] In moduleMain.AppProperties.Form.ListBoxLibraryFileList.Items
                materials.Add(New List(Of String))
            Next
            Dim lmat As List(Of String)
            lmat = materials.Item(ilibrary)
            ' Each library's list holds each material once, kept sorted after every addition.
            If Not lmat.Contains(comp.material) Then
                lmat.Add(comp.material)
                lmat.Sort()
            End If
            slComponents.Add(comp.name, materials)
        Else
            materials = DirectCast(slComponents.Item(comp.name), List(Of List(Of String)))
            Dim lmat As List(Of String)
            lmat = materials.Item(ilibrary)
            If Not lmat.Contains(comp.material) Then
                lmat.Add(comp.material)
                lmat.Sort()
            End If
        End If
    End Sub

End Module
