''' <summary>
''' Lists every point name found in the template library files beside the styles that each library
''' assigns to it. The main routine clears earlier results and creates a name column plus one
''' definition column per library. It reads the libraries in list order and hands every template
''' point to the per-point routine. That routine files the style under the point name at the current
''' library index. The sorted point names are then written to the list view, with as many rows per
''' name as its longest style list.
''' </summary>
Module moduleProcessTemplateLibraryPoints
    Dim slPoints As New SortedList
    Dim styles As List(Of List(Of String))
    Dim ilibrary As Integer = 0
    Dim iTotalPoints As Integer = 0

    Public Sub ProcessTemplateLibraryPoints()
        Try
            ' The collection and counters are rebuilt so that a second run starts empty.
            slPoints = New SortedList

            ilibrary = 0
            iTotalPoints = 0

            'Set up column for Point Name
            moduleMain.AppProperties.Form.ListViewPointNames.Columns.Clear()
            Dim col As ColumnHeader
            col = moduleMain.AppProperties.Form.ListViewPointNames.Columns.Add("Point Name")
            col.Width = 200

            'Set up column for each library
            For Each [lib] In moduleMain.AppProperties.Form.ListBoxLibraryFileList.Items
                col = moduleMain.AppProperties.Form.ListViewPointNames.Columns.Add(System.IO.Path.GetFileNameWithoutExtension([lib]) & " Definition")
                col.Width = 200

                Dim UnApprovedItl As New InRoads
                UnApprovedItl = UnApprovedItl.read([lib])
                If Not UnApprovedItl Is Nothing Then
                    ' Points are gathered only from the first template library in the file.
                    For Each cat In UnApprovedItl.TemplateLibrary(0).Category
                        RecurseCategories(cat)
                    Next
                End If
                ' The index moves on for unreadable files too, so the styles stay in the columns
                ' of their own files.
                ilibrary = ilibrary + 1
            Next

            'Fill listview
            moduleMain.AppProperties.Form.ListViewPointNames.Items.Clear()
            Dim entry As DictionaryEntry
            Dim lentries As List(Of List(Of String))
            For Each item As Object In slPoints
                entry = DirectCast(item, DictionaryEntry)
                lentries = DirectCast(entry.Value, List(Of List(Of String)))

                Dim lstr As List(Of String)
                Dim ientries As Integer = 0
                ' The number of rows needed is the largest style count among the libraries. For
                ' example, styles A in one file and B, C in another produce rows (A, B) and
                ' (blank, C).
                For Each lstr In lentries
                    If lstr.Count > ientries Then
                        ientries = lstr.Count
                    End If
                Next
                For i As Integer = 0 To ientries - 1
                    Dim lvItem As New ListViewItem
                    ' Each row is keyed by the point name plus its row number, so that rows of the
                    ' same point are distinct.
                    lvItem.Name = entry.Key & i.ToString
                    lvItem.Text = entry.Key
                    For Each lstr In lentries
                        If lstr.Count - 1 >= i Then
                            lvItem.SubItems.Add(lstr.Item(i))
                        Else
                            lvItem.SubItems.Add("")
                        End If
                    Next
                    moduleMain.AppProperties.Form.ListViewPointNames.Items.Add(lvItem)
                Next
            Next

            ' iTotalPoints counts every point occurrence, not just distinct names.
            moduleMain.AppProperties.Form.ToolStripStatusLabel1.Text = "Ready - " & iTotalPoints.ToString & " processed."
        Catch ex As Exception
            ' On an exception the run stops, the message is logged with this routine's name, and
            ' the partly filled list view stays as it is.
            moduleMain.AppProperties.Add2Log("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod.Name & " Reason: " & ex.Message)
        End Try
    End Sub

    Private Sub RecurseCategories(Cat As Category)
        ' The walk is depth first, taking nested categories before the templates at this level.
        If Not Cat.Category1 Is Nothing Then
            For Each childCat In Cat.Category1
                RecurseCategories(childCat)
            Next
        End If
        If Not Cat.Template Is Nothing Then
            For Each catTemplate As CategoryTemplate In Cat.Template
                If Not catTemplate.Points Is Nothing Then
                    For Each templatePoint As CategoryTemplatePointsPoint In catTemplate.Points
                        ProcessPoint(templatePoint)
                    Next
                End If
            Next
        End If
    End Sub

    Private Sub ProcessPoint(Point As CategoryTemplatePointsPoint)
        iTotalPoints = iTotalPoints + 1

        ' The first time a name is seen, it gets an empty style list for every library file, so
        ' any library index is valid for it later.
        If Not slPoints.Contains(Point.name) Then
            styles = New List(Of List(Of String))
            For Each [lib] In moduleMain.AppProperties.Form.ListBoxLibraryFileList.Items
                styles.Add(New List(Of String))
            Next
            Dim lstr As List(Of String)
            lstr = styles.Item(ilibrary)
            ' Duplicate styles within one library are skipped, and the list is re-sorted after
            ' each new style.
            If Not lstr.Contains(Point.style) Then
                lstr.Add(Point.style)
                lstr.Sort()
            End If
            slPoints.Add(Point.name, styles)
        Else
            styles = DirectCast(slPoints.Item(Point.name), List(Of List(Of String)))
            Dim lstr As List(Of String)
            lstr = styles.Item(ilibrary)
            If Not lstr.Contains(Point.style) Then
                lstr.Add(Point.style)
                lstr.Sort()
            End If
        End If
    End Sub

End Module
