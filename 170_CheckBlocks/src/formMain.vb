Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Public Class formMain
    Private Sub formMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This is set before the libraries load, so frm already refers to this form while they
        ' run.
        frm = Me

        ed.WriteMessage(vbLf & "Loading block libraries" & vbLf)
        LoadExceptionLists()
        GetKnownBlocks()
        ed.WriteMessage(vbLf & "Finished loading block libraries." & vbLf)

        MsgBox("Open a data file to create a list of missing cell/block data. Then Save to create a CSV report of cells/blocks status.")


    End Sub

    ''' <summary>
    ''' This handles only the PELTELIN Signs Data submenu item, not the Open item it is named after.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        ' Set the file name of the PELTELIN Signs data file here
        OpenFileDialog1.FileName = "Peltelin.Signs.xml"

        ' Set the file filtering options here
        OpenFileDialog1.Filter = "XML files|*.xml|All files|*.*"

        'setup filter and get file name for loading
        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then
            Return
        End If

        ' Clear current data
        TreeView1.Nodes.Clear()
        ListView1.Items.Clear()
        ' New lists are created rather than cleared, so lists still held by earlier tree node tags
        ' are left untouched.
        MissingBlocksSignsData = New List(Of ListViewItem)
        MissingBlocksLibraryData = New List(Of ListViewItem)

        ' load block versions in drawing and compare with library versions
        ProcessPELTELINSignsPart1(OpenFileDialog1.FileName)
        ' Both passes read the same file, and Part1 runs before Part2.
        ProcessPELTELINSignsPart2(OpenFileDialog1.FileName)

        ' Expand tree
        TreeView1.ExpandAll()

    End Sub

    Private Sub EntityManagerDataToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EntityManagerDataToolStripMenuItem.Click
        ' Set the file name of the Entity Manager data file here
        OpenFileDialog1.FileName = "PayitemDB.xml"

        ' Set the file filtering options here
        OpenFileDialog1.Filter = "XML files|*.xml|All files|*.*"

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            ' Clear current data
            TreeView1.Nodes.Clear()
            ListView1.Items.Clear()
            MissingBlocksSignsData = New List(Of ListViewItem)
            MissingBlocksLibraryData = New List(Of ListViewItem)

            ProcessEntityManager(OpenFileDialog1.FileName)

            ' Expand tree
            TreeView1.ExpandAll()

        End If

    End Sub

    Private Sub DrawSignsCSVToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DrawSignsCSVToolStripMenuItem.Click
        ' Set the file name of the Draw Signs CSV file here
        OpenFileDialog1.FileName = "C:\PELTELIN2010\MDLAPPS\DrawSignPanelCellFile.csv"

        ' Set the file filtering options here
        OpenFileDialog1.Filter = "CSV files|*.csv|All files|*.*"

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            ' Clear current data
            TreeView1.Nodes.Clear()
            ListView1.Items.Clear()
            MissingBlocksSignsData = New List(Of ListViewItem)
            MissingBlocksLibraryData = New List(Of ListViewItem)

            ProcessDrawSigns(OpenFileDialog1.FileName)

            ' Expand tree
            TreeView1.ExpandAll()

        End If

    End Sub

    Private Sub AxiomCellLibDumpCSVToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AxiomCellLibDumpCSVToolStripMenuItem.Click
        ' Set the file name of the Axiom cell dump report here
        OpenFileDialog1.FileName = "AxiomDump.csv"

        ' Set the file filtering options here
        OpenFileDialog1.Filter = "Report files|*.csv|All files|*.*"

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then

            MissingBlocksSignsData = New List(Of ListViewItem)
            MissingBlocksLibraryData = New List(Of ListViewItem)

            ProcessMissingCellAxiomDump(OpenFileDialog1.FileName)

        End If

    End Sub

    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect

        ' list view selection
        ListView1.Items.Clear()

        Dim tn = DirectCast(sender, TreeView).SelectedNode

        'is this a treeview node with a listview attached?
        If tn.Tag IsNot Nothing Then
            ' Clearing the list first matters because the same ListViewItem objects are re-added
            ' on every selection, and an item may belong to only one ListView at a time. Nodes
            ' with no Tag have no item list and leave the view empty.
            For Each li As ListViewItem In CType(tn.Tag, List(Of ListViewItem))
                ListView1.Items.Add(li)
            Next
        End If

    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub SaveToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem.Click

        ' An empty tree means no data file has been processed since the form loaded.
        If TreeView1.Nodes.Count < 1 Then
            MsgBox("Nothing to save.")
            Return
        End If

        ' Set the filename here
        If SaveFileDialog1.ShowDialog() = DialogResult.OK Then

            Dim f = SaveFileDialog1.FileName()
            SaveData(f)

        End If

    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        ' This local frm hides the module-level frm for this method only.
        Dim frm As New AboutBox
        frm.ShowDialog()
    End Sub

    Private Sub ReadMeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReadMeToolStripMenuItem.Click

        ' The read-me PDF is looked for beside the add-in assembly. UseShellExecute opens it with
        ' the viewer associated with PDF files.
        Dim dll As String = Reflection.Assembly.GetExecutingAssembly.Location
        Dim di As New IO.FileInfo(dll)
        Dim pdf As String = System.IO.Path.Combine(di.DirectoryName, "Using PELTELIN Check Blocks Utility.pdf")

        Dim startInfo As ProcessStartInfo = New ProcessStartInfo(pdf)
        startInfo.UseShellExecute = True
        Process.Start(startInfo)

    End Sub

    Private Sub ExportBlockLibrariesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportBlockLibrariesToolStripMenuItem.Click
        Dim exportFile As String = ""
        With SaveFileDialogBlockLibraries
            Dim res As DialogResult = .ShowDialog()
            If res = DialogResult.OK Then
                exportFile = .FileName
            Else
                ' On cancel, exportFile stays empty and the file is never opened.
                Return
            End If
        End With

        ' StreamWriter overwrites any existing file at this path.
        Using sw As New StreamWriter(exportFile)

            sw.WriteLine("<BlockLibaries>")

            ' Each entry pairs a library name with its block names. The Value is converted to
            ' List(Of String) on assignment and throws if it holds another type.
            For Each kvp As DictionaryEntry In slKnownBlocks
                sw.WriteLine("  <Library Name=" & Chr(34) & System.Security.SecurityElement.Escape(CStr(kvp.Key)) & Chr(34) & " >")
                sw.WriteLine("      <Blocks>")

                Dim lst As List(Of String) = kvp.Value
                For Each blkname As String In lst
                    sw.WriteLine("          <Block Name=" & Chr(34) & System.Security.SecurityElement.Escape(blkname) & Chr(34) & " />")
                Next

                sw.WriteLine("      </Blocks>")
                sw.WriteLine("  </Library>")

            Next

            sw.WriteLine("</BlockLibaries>")


        End Using

    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SaveAsToolStripMenuItem.Click

    End Sub

End Class
