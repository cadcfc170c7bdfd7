Imports System.IO
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Xml

Public Class formMain
    Private Sub formMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Text = My.Application.Info.Title

        Initialize()

    End Sub

    Private Sub ButtonExecuteActions_Click(sender As Object, e As EventArgs) Handles ButtonExecuteActions.Click

        ExecuteActions()

        ' Automatically Select the Results tab
        TabControl1.SelectedTab = TabPageResults

    End Sub

    Private Sub ToolStripMenuItemExit_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemExit.Click

        Close()

    End Sub

    Private Sub ToolStripMenuItemOpen_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemOpen.Click

        OpenProject()

    End Sub

    Private Sub ToolStripMenuItemAbout_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAbout.Click

        ' Create the about dialog box
        Dim aboutBox As New formAboutBox1

        ' Show this dialog box modally (user cannot switch back to main form until dialog box closed)
        aboutBox.ShowDialog(Me)

    End Sub

    Private Sub ToolStripMenuItemReset_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemReset.Click

        ' Allow user to reset default commands (default is to use 3DDeliverables)

        ' Load tool defaults
        Dim sPlatform As Object
        ' The resource name must be the root namespace plus the embedded file name, or no stream
        ' is found.
        Using objReader As New StreamReader(Reflection.Assembly.GetAssembly(Me.GetType).GetManifestResourceStream("Create3DDeliverables.Create3DDeliverablesData.xml"))
            Commands = C3DDeliverables.Read(objReader)
        End Using

        LoadCommands(True)

        ' Remove opposite 3D Deliverables Tool
        If PlatformType = ItemsChoiceType.MicroStation Then
            sPlatform = New C3DDeliverablesAutoCAD
        Else
            sPlatform = New C3DDeliverablesMicroStation
        End If

        Dim item
        For Each item In Commands.Items

            ' Only the first item of that type is removed.
            If item.GetType Is sPlatform.GetType Then
                item.Remove()
                Exit For
            End If

        Next

        ' Save new command list and data path
        Try
            Commands.Write(DataPath)
            ToolStripStatusLabel1.Text = "Commands written to " & DataPath & "."
        Catch ex As Exception
            ToolStripStatusLabel1.Text = "Error writing settings file " & DataPath & "."
        End Try

    End Sub

    Private Sub ToolStripMenuItemAccess_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemAccess.Click

        ' Allow user to access application settings (XML) via notepad
        Try
            Dim objNotepad As New Process

            objNotepad.StartInfo.FileName = "notepad.exe"
            objNotepad.StartInfo.Arguments = DataPath
            objNotepad.Start()
        Catch ex As Exception
            ' A failed launch is reported only in the status bar.
            ToolStripStatusLabel1.Text = "Error opening settings file " & DataPath & "."
        End Try

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged

        ' The Actions list is rebuilt only after a command check changed and a project path is
        ' set; otherwise the list from the previous visit stays.
        If TabControl1.SelectedTab Is TabPageActions And moduleMain.Update = True Then
            ' Projects file must be selected to get here from the Commands tab
            If Not ProjectPath = "" Then
                ToolStripStatusLabel1.Text = ProjectPath
                ListSelectedProjectFiles()
            End If
        End If
        ' Cleared once the Actions tab is shown, so leaving and returning without touching a
        ' checkbox does not rebuild the list.
        If TabControl1.SelectedTab Is TabPageActions Then moduleMain.Update = False

    End Sub

    Private Sub ListViewCommands_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles ListViewCommands.ItemChecked

        ' Any check or uncheck marks the Actions list as stale.
        moduleMain.Update = True

    End Sub

    Private Sub ListViewActions_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles ListViewActions.ColumnClick

        Dim listView As ListView = DirectCast(sender, ListView)

        ' Adjust listView sorting order
        If (listView.Sorting = SortOrder.Ascending) Then
            listView.Sorting = SortOrder.Descending
        Else
            listView.Sorting = SortOrder.Ascending
        End If

        Dim sorter As ListViewItemComparer = New ListViewItemComparer(e.Column, listView)
        listView.ListViewItemSorter = sorter
        listView.Sort()
        ' Clearing the sorter stops later item additions from being re-sorted with this column.
        listView.ListViewItemSorter = Nothing

    End Sub

    Private Sub ToolStripMenuItemHelpDocument_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItemHelpDocument.Click

        ' Create and show help dialog box
        Dim helpDocument As New formBrowser

        ' Show this dialog box modally (user cannot switch back to main form until dialog box closed)
        helpDocument.ShowDialog()

    End Sub

End Class
