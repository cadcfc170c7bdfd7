' Checks block names listed in several sources against the block definitions actually stored in
' the DWG files of a library folder, and shows the differences in the form's tree and list views
' and in a CSV report. GetKnownBlocks must run before any Process routine, because each of them
' looks names up in slKnownBlocks. Each Process routine adds a tree node whose Tag collects its
' result rows. Node colours mean: dark green when every name was found, goldenrod when a name was
' found only in another library, and red when a name was found nowhere. The rows also go into
' MissingBlocksSignsData or MissingBlocksLibraryData, and ProcessMissingCellAxiomDump also fills
' ExtraneousBlocks. SaveData writes these lists out, skipping names in lstBlockExceptions, which
' LoadExceptionLists fills.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports System.IO
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Reflection
Imports System.Drawing
Imports System.Windows.Forms

Module modMain
    ''' <summary>
    ''' These three fields are set once, when the module is first used, so they keep pointing at
    ''' that document even if another drawing becomes active later.
    ''' </summary>
    Public doc As Document = Core.Application.DocumentManager.MdiActiveDocument
    Public ed As Editor = doc.Editor
    Public db As Database = doc.Database
    Public frm As formMain
    ''' <summary>
    ''' Keys are lower-case DWG file names with extension, as built by GetKnownBlocks, for example
    ''' "signs.dwg". Each value is a List(Of String) of trimmed, lower-case block names. Every
    ''' lookup elsewhere lower-cases its name first so that it matches this form.
    ''' </summary>
    Public slKnownBlocks As SortedList
    ''' <summary>
    ''' Holds trimmed, upper-case block names; SaveData upper-cases each name before checking it
    ''' against this list.
    ''' </summary>
    Public lstBlockExceptions As List(Of String)
    Public PELTELINBlockLibraryPath As String = modUtils.GetSettingVariablePath(My.Settings.PELTELINBlockLibraryFolder)
    ''' <summary>
    ''' Replaced by each call to ProcessPELTELINSignsPart1 or ProcessPELTELINSignsPart2 with the
    ''' contents of the file that call reads.
    ''' </summary>
    Dim SignsData As ApplicationSettings
    ''' <summary>
    ''' This list is only added to in this module, so it must already exist before the Process
    ''' routines run. Each row has five columns in ResultColumn order.
    ''' </summary>
    Public MissingBlocksSignsData As List(Of ListViewItem)
    ''' <summary>
    ''' Each row has two columns: the block name and the library key it came from.
    ''' </summary>
    Public ExtraneousBlocks As New List(Of ListViewItem)
    ''' <summary>
    ''' Distinct lower-case cell names seen in the last dump processed; used to find library blocks
    ''' that the dump never mentions.
    ''' </summary>
    Public AxiomDumpAllCells As List(Of String)
    ''' <summary>
    ''' This list is only appended to here, by ProcessPELTELINSignsPart2, so it must already exist
    ''' before that routine runs.
    ''' </summary>
    Public MissingBlocksLibraryData As List(Of ListViewItem)

    ''' <summary>
    ''' These values are used as positions in SignsData.Items. Only SignPanels and SignPosts are
    ''' read here, and the item at each position must have the type the code casts it to.
    ''' </summary>
    Private Enum Section
        RootFolder = 0
        ServerRootFolder = 1
        Blocks = 2
        LineType = 3
        AssemblyLayout = 4
        SignPanelApplications = 5
        SignPanels = 6
        SignPosts = 7
    End Enum

    ''' <summary>
    ''' These are sub-item indexes. SubItems(0) is the item's own text, so Title reads the text
    ''' passed to Items.Add or to New ListViewItem.
    ''' </summary>
    Private Enum ResultColumn
        Title = 0
        Name = 1
        Missing = 2
        Found = 3
        Description = 4
    End Enum

    ''' <summary>
    ''' Holds one cell line of a draw-signs file. Cell is the trimmed first field and Name is the
    ''' second field. Description is the most recent DESCRIPTION value seen before the line.
    ''' </summary>
    Private Class DrawSignsItem
        Public Property Cell As String
        Public Property Description As String
        Public Property Name As String
    End Class

    ''' <summary>
    ''' Reads comma-separated lines of the form file,cell,library. The first field is reduced to a
    ''' lower-case DWG file name, for example "C:\cells\Signs.cel" becomes "signs.dwg". A cell found
    ''' in that library adds no row. A cell found only in other libraries adds one row per library
    ''' that holds it. A cell found nowhere adds a row whose found column is "na". Afterwards,
    ''' library blocks never named in the dump are collected into ExtraneousBlocks.
    ''' </summary>
    Public Sub ProcessMissingCellAxiomDump(FileName As String)
        Dim strLine As String
        Dim strFileName As String = ""
        Dim strSourceCellLibrary As String = ""
        Dim strSourceCellName As String = ""
        Dim FoundMatch As Boolean = False

        Dim lvItem As ListViewItem
        ' The node's Tag collects the rows reported under it.
        Dim SignCellsNode As TreeNode = frm.TreeView1.Nodes.Add("Sign Cells")
        SignCellsNode.ForeColor = Color.DarkGreen
        SignCellsNode.Tag = New List(Of ListViewItem)
        SignCellsNode.ForeColor = Color.DarkGreen
        AxiomDumpAllCells = New List(Of String)
        ExtraneousBlocks = New List(Of ListViewItem)

        Dim srMD As New StreamReader(FileName)
        Using srMD
            Do
                strLine = srMD.ReadLine
                If strLine Is Nothing Then Exit Do
                Try
                    strFileName = (Trim(Path.GetFileNameWithoutExtension(strLine.Split(",")(0))) & ".dwg").ToLower
                    strSourceCellName = Trim(strLine.Split(",")(1)).ToLower
                    strSourceCellLibrary = strLine.Split(",")(2)
                    If Not AxiomDumpAllCells.Contains(strSourceCellName) Then AxiomDumpAllCells.Add(strSourceCellName)
                Catch ex As System.Exception
                    Continue Do
                End Try
                FoundMatch = False
                ' AndAlso keeps the cast from running when the file is not a key. In that case the
                ' indexer gives Nothing, and calling Contains on it would throw.
                If slKnownBlocks.Contains(strFileName) AndAlso CType(slKnownBlocks(strFileName), List(Of String)).Contains(strSourceCellName) Then
                    FoundMatch = True
                Else
                    For Each PELTELINLibrary As String In slKnownBlocks.Keys
                        If CType(slKnownBlocks(PELTELINLibrary), List(Of String)).Contains(strSourceCellName) Then
                            lvItem = frm.ListView1.Items.Add(strSourceCellName)
                            lvItem.SubItems.Add(strSourceCellName)
                            lvItem.SubItems.Add(strFileName)
                            lvItem.SubItems.Add(PELTELINLibrary)
                            lvItem.SubItems.Add(strSourceCellLibrary)
                            CType(SignCellsNode.Tag, List(Of ListViewItem)).Add(lvItem)
                            SignCellsNode.ForeColor = Color.Goldenrod
                            MissingBlocksSignsData.Add(lvItem)
                            FoundMatch = True
                        End If
                    Next
                End If

                If Not FoundMatch Then
                    lvItem = frm.ListView1.Items.Add(strSourceCellName)
                    lvItem.SubItems.Add(strSourceCellName)
                    lvItem.SubItems.Add(strFileName)
                    lvItem.SubItems.Add("na")
                    lvItem.SubItems.Add(strSourceCellLibrary)
                    CType(SignCellsNode.Tag, List(Of ListViewItem)).Add(lvItem)
                    ' Red replaces only green. Once any row has turned the node goldenrod, it
                    ' stays goldenrod, while a red node turns goldenrod if a later cell is found
                    ' elsewhere.
                    If SignCellsNode.ForeColor = Color.DarkGreen Then SignCellsNode.ForeColor = Color.Red
                    MissingBlocksSignsData.Add(lvItem)
                End If
            Loop While strLine IsNot Nothing

            'Any PELTELIN Cells not used in subject areas
            For Each DictEintry As DictionaryEntry In slKnownBlocks
                ' Both sides are lower-case, so a block counts as extraneous only when no dump
                ' line named it under any file.
                Dim PELTELINBlockList As List(Of String) = DictEintry.Value
                For Each strBlockName As String In PELTELINBlockList
                    If Not AxiomDumpAllCells.Contains(strBlockName) Then
                        Dim lviPELTELINCell As New ListViewItem(strBlockName)
                        lviPELTELINCell.SubItems.Add(DictEintry.Key.ToString)
                        ExtraneousBlocks.Add(lviPELTELINCell)
                    End If
                Next
            Next
        End Using

    End Sub



    ''' <summary>
    ''' Parses a draw-signs listing into groups of cells keyed by library file name, then hands them
    ''' to CompareToPELTELINBlockLibraries. The first line is read and dropped. After that, a "CELL
    ''' LIBRARY = " line starts or resumes a group, a "DESCRIPTION = " line sets the description for
    ''' the cells that follow, and any other line containing a comma is a cell. Lines matching none
    ''' of these are ignored.
    ''' </summary>
    Public Sub ProcessDrawSigns(FileName As String)
        Dim strLine As String
        Dim strCurrentLibraryName As String = ""
        Dim strCurrentLibraryDescription As String = ""
        Dim diDrawSignsLine As DrawSignsItem
        ' Cell lines that appear before the first CELL LIBRARY line go into this initial list,
        ' which is never added to slNewCollection and so is never compared.
        Dim lstcurrentLibraryCells As New List(Of DrawSignsItem)
        Dim slNewCollection As New SortedList

        Dim srlLibraryBlocks As New StreamReader(FileName)
        Using srlLibraryBlocks
            strLine = srlLibraryBlocks.ReadLine
            Do
                strLine = srlLibraryBlocks.ReadLine
                ' At end of file strLine is Nothing, and InStr returns 0 for it, so no branch runs
                ' and the Loop While test ends the loop. The header tests come before the comma
                ' test, so a DESCRIPTION line that contains a comma is still treated as a
                ' description.
                If InStr(strLine, "CELL LIBRARY = ") > 0 Then
                    ' Only the text between the first and second "=" is kept. Path.GetFileName
                    ' then drops any folder, so " C:\lib\Signs.cel" becomes the key "signs.cel"
                    ' after trimming and lower-casing.
                    strCurrentLibraryName = strLine.Split("=")(1)
                    strCurrentLibraryName = Path.GetFileName(strCurrentLibraryName)
                    ' If a library appears twice in the file, its later cells are appended to the
                    ' same list instead of replacing it.
                    If slNewCollection.Contains(Trim(strCurrentLibraryName).ToLower) Then
                        lstcurrentLibraryCells = slNewCollection.Item(Trim(strCurrentLibraryName).ToLower)
                    Else
                        lstcurrentLibraryCells = New List(Of DrawSignsItem)
                        slNewCollection.Add(Trim(strCurrentLibraryName).ToLower, lstcurrentLibraryCells)
                    End If
                ElseIf InStr(strLine, "DESCRIPTION = ") > 0 Then
                    strCurrentLibraryDescription = strLine.Split("=")(1)
                ElseIf InStr(strLine, ",") > 0 Then
                    'Found a block to process
                    diDrawSignsLine = New DrawSignsItem
                    diDrawSignsLine.Cell = Trim(strLine.Split(",")(0))
                    diDrawSignsLine.Name = strLine.Split(",")(1)
                    diDrawSignsLine.Description = strCurrentLibraryDescription
                    lstcurrentLibraryCells.Add(diDrawSignsLine)
                End If
            Loop While strLine IsNot Nothing
        End Using

        CompareToPELTELINBlockLibraries(slNewCollection)

    End Sub

    ''' <summary>
    ''' Adds a "Draw Sign Cells" node with one child per library group and checks each cell as
    ''' ProcessMissingCellAxiomDump does. Here the row title is the cell's Name, the fourth column
    ''' carries the group's description, and the colour applies to the library child node.
    ''' </summary>
    Private Sub CompareToPELTELINBlockLibraries(slLibraryCells As SortedList)
        Dim strSourceCellName As String = ""
        Dim strSourceCellDescription As String = ""
        Dim strFileName As String = ""
        Dim strSourceCellLibrary As String = ""

        Dim lvItem As ListViewItem

        Dim FoundMatch As Boolean = False
        Dim SignCellsNode As TreeNode = frm.TreeView1.Nodes.Add("Draw Sign Cells")
        SignCellsNode.ForeColor = Color.DarkGreen

        For Each de As DictionaryEntry In slLibraryCells
            Dim tvSignLibrary As TreeNode = SignCellsNode.Nodes.Add(de.Key)
            tvSignLibrary.Tag = New List(Of ListViewItem)
            tvSignLibrary.ForeColor = Color.DarkGreen
            ' The group key's extension is swapped for .dwg, so the key "signs.cel" is checked
            ' against the library "signs.dwg".
            strFileName = (Trim(Path.GetFileNameWithoutExtension(de.Key)) & ".dwg").ToLower
            For Each diSignCell As DrawSignsItem In CType(de.Value, List(Of DrawSignsItem))
                FoundMatch = False
                strSourceCellName = Trim(diSignCell.Cell)
                strSourceCellDescription = Trim(diSignCell.Description)
                strSourceCellLibrary = Trim(diSignCell.Name)
                'Compare by DWG file name
                If slKnownBlocks.Contains(strFileName) AndAlso CType(slKnownBlocks(strFileName), List(Of String)).Contains(Trim(strSourceCellName).ToLower) Then
                    FoundMatch = True
                Else
                    For Each PELTELINLibrary As String In slKnownBlocks.Keys
                        If CType(slKnownBlocks(PELTELINLibrary), List(Of String)).Contains(Trim(strSourceCellName).ToLower) Then
                            lvItem = frm.ListView1.Items.Add(strSourceCellLibrary)
                            lvItem.SubItems.Add(strSourceCellName)
                            lvItem.SubItems.Add(strFileName)
                            lvItem.SubItems.Add(PELTELINLibrary)
                            lvItem.SubItems.Add(strSourceCellDescription)
                            CType(tvSignLibrary.Tag, List(Of ListViewItem)).Add(lvItem)
                            tvSignLibrary.ForeColor = Color.Goldenrod
                            MissingBlocksSignsData.Add(lvItem)
                            FoundMatch = True
                        End If
                    Next
                End If
                If Not FoundMatch Then
                    lvItem = frm.ListView1.Items.Add(strSourceCellLibrary)
                    lvItem.SubItems.Add(strSourceCellName)
                    lvItem.SubItems.Add(strFileName)
                    lvItem.SubItems.Add("na")
                    lvItem.SubItems.Add(strSourceCellDescription)
                    CType(tvSignLibrary.Tag, List(Of ListViewItem)).Add(lvItem)
                    If tvSignLibrary.ForeColor = Color.DarkGreen Then tvSignLibrary.ForeColor = Color.Red
                    MissingBlocksSignsData.Add(lvItem)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Reads the signs settings file and, for each sign panel class, adds a child node and checks
    ''' each panel's block against the library named by the class. Then it does the same for the pay
    ''' items of the sign posts section. A block counts as present only if the class library,
    ''' lower-cased, is a key of slKnownBlocks, so the library text must include the .dwg extension.
    ''' For example, "Signs.dwg" matches, but "Signs" would report every block.
    ''' </summary>
    Public Sub ProcessPELTELINSignsPart1(FileName As String)
        Dim strSourceCellName As String = ""
        Dim strSourceCellLibrary As String = ""
        Dim FoundMatch As Boolean = False

        Dim lvItem As ListViewItem
        Dim tnNode As TreeNode
        Try
            ed.WriteMessage(vbLf & "Processing blocks..." & vbLf)
            Dim FDOTSIgnsCatTreeViewNode As TreeNode = frm.TreeView1.Nodes.Add("Sign Panel Categories")
            FDOTSIgnsCatTreeViewNode.ForeColor = Color.DarkGreen

            SignsData = New ApplicationSettings
            SignsData = ApplicationSettings.Read(FileName)
            'Process blocks from PELTELIN.Signs.xml for signs
            For Each spc As ApplicationSettingsSignPanelsClass In CType(SignsData.Items(Section.SignPanels), ApplicationSettingsSignPanels).Class
                tnNode = FDOTSIgnsCatTreeViewNode.Nodes.Add(spc.name)
                tnNode.Tag = New List(Of ListViewItem)
                tnNode.ForeColor = Color.DarkGreen
                For Each sp As ApplicationSettingsSignPanelsClassPanel In spc.Panel
                    strSourceCellName = Trim(sp.block).ToLower
                    strSourceCellLibrary = Trim(spc.library).ToLower
                    ' OrElse skips the cast when the library is not a key, so Contains is never
                    ' called on Nothing. Matching rows are reported under the same colour rules as
                    ' the dump routine.
                    If Not slKnownBlocks.Contains(strSourceCellLibrary) OrElse Not CType(slKnownBlocks(strSourceCellLibrary), List(Of String)).Contains(strSourceCellName) Then
                        FoundMatch = False
                        For Each blockLibrary As String In slKnownBlocks.Keys
                            If CType(slKnownBlocks(blockLibrary), List(Of String)).Contains(strSourceCellName) Then
                                lvItem = frm.ListView1.Items.Add(sp.name)
                                lvItem.SubItems.Add(sp.block)
                                lvItem.SubItems.Add(spc.library)
                                lvItem.SubItems.Add(blockLibrary)
                                lvItem.SubItems.Add(sp.description)
                                CType(tnNode.Tag, List(Of ListViewItem)).Add(lvItem)
                                tnNode.ForeColor = Color.Goldenrod
                                MissingBlocksSignsData.Add(lvItem)
                                FoundMatch = True
                            End If
                        Next
                        If Not FoundMatch Then
                            lvItem = frm.ListView1.Items.Add(sp.name)
                            lvItem.SubItems.Add(sp.block)
                            lvItem.SubItems.Add(spc.library)
                            lvItem.SubItems.Add("na")
                            lvItem.SubItems.Add(sp.description)
                            CType(tnNode.Tag, List(Of ListViewItem)).Add(lvItem)
                            If tnNode.ForeColor = Color.DarkGreen Then tnNode.ForeColor = Color.Red
                            MissingBlocksSignsData.Add(lvItem)
                        End If
                    End If
                Next sp
            Next spc

            'process blocks from PELTELIN.Signs.xml for sign posts and pay items
            Dim PELTELINPayItemsTreeViewNode As TreeNode
            ' Only the first PayItems entry is read, and its library applies to every pay item in
            ' it. If there is no first entry, indexing fails and the outer handler reports it.
            Dim PELTELINSignPosts As ApplicationSettingsSignPosts = CType(SignsData.Items(Section.SignPosts), ApplicationSettingsSignPosts)
            PELTELINPayItemsTreeViewNode = FDOTSIgnsCatTreeViewNode.Nodes.Add("Pay Items Library")
            PELTELINPayItemsTreeViewNode.Tag = New List(Of ListViewItem)
            PELTELINPayItemsTreeViewNode.ForeColor = Color.DarkGreen
            For Each spp As PayItem In PELTELINSignPosts.PayItems(0).PayItem
                strSourceCellName = Trim(spp.block).ToLower
                strSourceCellLibrary = Trim(PELTELINSignPosts.PayItems(0).library).ToLower
                If Not slKnownBlocks.Contains(strSourceCellLibrary) OrElse Not CType(slKnownBlocks(strSourceCellLibrary), List(Of String)).Contains(strSourceCellName) Then
                    FoundMatch = False
                    For Each blockLibrary As String In slKnownBlocks.Keys
                        If CType(slKnownBlocks(blockLibrary), List(Of String)).Contains(strSourceCellName) Then
                            lvItem = frm.ListView1.Items.Add(spp.name)
                            lvItem.SubItems.Add(spp.block)
                            lvItem.SubItems.Add(PELTELINSignPosts.PayItems(0).library)
                            lvItem.SubItems.Add(blockLibrary)
                            lvItem.SubItems.Add(spp.description)
                            CType(PELTELINPayItemsTreeViewNode.Tag, List(Of ListViewItem)).Add(lvItem)
                            PELTELINPayItemsTreeViewNode.ForeColor = Color.Goldenrod
                            MissingBlocksSignsData.Add(lvItem)
                            FoundMatch = True
                        End If
                    Next
                    If Not FoundMatch Then
                        lvItem = frm.ListView1.Items.Add(spp.name)
                        lvItem.SubItems.Add(spp.block)
                        lvItem.SubItems.Add(PELTELINSignPosts.PayItems(0).library)
                        lvItem.SubItems.Add("na")
                        lvItem.SubItems.Add(spp.description)
                        CType(PELTELINPayItemsTreeViewNode.Tag, List(Of ListViewItem)).Add(lvItem)
                        If PELTELINPayItemsTreeViewNode.ForeColor = Color.DarkGreen Then PELTELINPayItemsTreeViewNode.ForeColor = Color.Red
                        MissingBlocksSignsData.Add(lvItem)
                    End If
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' The AutoCAD exception is caught first because it derives from System.Exception. Both
            ' handlers show the same message, built from the current method's name.
            MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the comparison in reverse. It first builds a map from each panel class library,
    ''' lower-cased, to the distinct block names the settings file lists for it. Each library with
    ''' no DWG of that name has all its listed blocks reported with "na". Otherwise each block
    ''' stored in that DWG but not listed for that library is reported, either with every other
    ''' settings library that lists it or with "na". These rows go to MissingBlocksLibraryData.
    ''' </summary>
    Public Sub ProcessPELTELINSignsPart2(FileName As String)
        Dim strSourceCellName As String = ""
        Dim strSourceCellLibrary As String = ""
        Dim FoundMatch As Boolean = False
        Dim tvLibrary As TreeNode
        Dim slPELTELINSigns As New SortedList
        Dim PELTELINBlockList As List(Of String)

        Try
            ed.WriteMessage(vbLf & "Processing blocks..." & vbLf)
            Dim FDOTSIgnsCatTreeViewNode As TreeNode
            FDOTSIgnsCatTreeViewNode = frm.TreeView1.Nodes.Add("All Known Sign Blocks")
            FDOTSIgnsCatTreeViewNode.ForeColor = Color.DarkGreen

            SignsData = New ApplicationSettings
            SignsData = ApplicationSettings.Read(FileName)
            For Each spc As ApplicationSettingsSignPanelsClass In CType(SignsData.Items(Section.SignPanels), ApplicationSettingsSignPanels).Class
                strSourceCellLibrary = Trim(spc.library).ToLower
                ' Several classes can share a library, so their panel blocks are merged into one
                ' list per library.
                If Not slPELTELINSigns.Contains(strSourceCellLibrary) Then
                    slPELTELINSigns.Add(strSourceCellLibrary, New List(Of String))
                End If
                PELTELINBlockList = slPELTELINSigns.Item(Trim(strSourceCellLibrary).ToLower)
                For Each sp As ApplicationSettingsSignPanelsClassPanel In spc.Panel
                    strSourceCellName = Trim(sp.block).ToLower
                    'Create a collection from the XML data from PELTELIN.Signs.xml
                    If Not PELTELINBlockList.Contains(strSourceCellName) Then PELTELINBlockList.Add(strSourceCellName)
                Next sp
            Next

            For Each DictEintry As DictionaryEntry In slPELTELINSigns
                tvLibrary = FDOTSIgnsCatTreeViewNode.Nodes.Add(DictEintry.Key)
                tvLibrary.Tag = New List(Of ListViewItem)
                tvLibrary.ForeColor = Color.DarkGreen
                If Not slKnownBlocks.Contains(DictEintry.Key) Then
                    'Process blocks from the xml file whose library was not found among the block libraries
                    For Each PELTELINBlock As String In DictEintry.Value
                        Dim lvi As ListViewItem = frm.ListView1.Items.Add(PELTELINBlock)
                        lvi.SubItems.Add(PELTELINBlock)
                        lvi.SubItems.Add(DictEintry.Key)
                        lvi.SubItems.Add("na")
                        lvi.SubItems.Add("na")
                        CType(tvLibrary.Tag, List(Of ListViewItem)).Add(lvi)
                        ' Red is set unconditionally here, because every block of this library is
                        ' unaccounted for.
                        tvLibrary.ForeColor = Color.Red
                        MissingBlocksLibraryData.Add(lvi)
                    Next
                Else
                    'Process blocks that are not compared to PELTELIN signs XML
                    Try
                        For Each PELTELINBlock As String In CType(slKnownBlocks(DictEintry.Key), List(Of String))
                            If Not CType(slPELTELINSigns(DictEintry.Key), List(Of String)).Contains(PELTELINBlock) Then
                                'Found a missing block add it to the collection
                                FoundMatch = False
                                For Each FDOTsignsLibrary As DictionaryEntry In slPELTELINSigns
                                    If CType(FDOTsignsLibrary.Value, List(Of String)).Contains(PELTELINBlock) Then
                                        FoundMatch = True
                                        Dim lvi As ListViewItem = frm.ListView1.Items.Add(PELTELINBlock)
                                        lvi.SubItems.Add(PELTELINBlock)
                                        lvi.SubItems.Add(DictEintry.Key)
                                        lvi.SubItems.Add(FDOTsignsLibrary.Key)
                                        lvi.SubItems.Add("na")
                                        CType(tvLibrary.Tag, List(Of ListViewItem)).Add(lvi)
                                        If tvLibrary.ForeColor = Color.DarkGreen Then tvLibrary.ForeColor = Color.Red
                                        MissingBlocksLibraryData.Add(lvi)
                                    End If
                                Next
                                If Not FoundMatch Then
                                    Dim lvi As ListViewItem = frm.ListView1.Items.Add(PELTELINBlock)
                                    lvi.SubItems.Add(PELTELINBlock)
                                    lvi.SubItems.Add(DictEintry.Key)
                                    lvi.SubItems.Add("na")
                                    lvi.SubItems.Add("na")
                                    CType(tvLibrary.Tag, List(Of ListViewItem)).Add(lvi)
                                    If tvLibrary.ForeColor = Color.DarkGreen Then tvLibrary.ForeColor = Color.Red
                                    MissingBlocksLibraryData.Add(lvi)
                                End If
                            End If
                        Next
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    Catch ex As System.Exception
                        MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
                    End Try
                End If
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' This is the only routine here that clears the tree and list views, so any routine run before
    ''' it loses its display; the shared result lists are left as they are. It reads the category
    ''' hierarchy and walks each top category through ProcessCategory and ProcessPayitems under one
    ''' root node.
    ''' </summary>
    Public Sub ProcessEntityManager(FileName As String)
        Dim tn As TreeNode

        Try
            frm.TreeView1.Nodes.Clear()
            frm.ListView1.Items.Clear()
            Dim PIC As New PayitemCategory
            PIC = PIC.Read(FileName)

            tn = frm.TreeView1.Nodes.Add("PELTELIN Entity Manager")
            tn.ForeColor = Color.DarkGreen
            For Each cat As PayitemCategory In PIC.Categories
                Dim tnChild As TreeNode = tn.Nodes.Add(cat.Title)
                ProcessCategory(cat, tnChild)
                ProcessPayitems(cat, tnChild)
            Next cat

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        Catch ex As System.Exception
            MsgBox("Exception in: " & MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Recurses depth-first: each subcategory gets its own node and is fully processed, with its
    ''' pay items checked after its own subcategories. A category with no Categories ends the
    ''' recursion.
    ''' </summary>
    Public Sub ProcessCategory(pic As PayitemCategory, tn As TreeNode)
        If pic.Categories IsNot Nothing Then
            For Each cat As PayitemCategory In pic.Categories
                Dim tnChild As TreeNode = tn.Nodes.Add(cat.Title)
                ProcessCategory(cat, tnChild)
                ProcessPayitems(cat, tnChild)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Checks each pay item's block against its block library, using the same rules as the sign
    ''' routines. Unlike those routines, the rows are created with New ListViewItem and are not
    ''' added to frm.ListView1; they live only in the node's Tag and in MissingBlocksSignsData. A
    ''' category without pay items keeps a green node and no Tag list.
    ''' </summary>
    Public Sub ProcessPayitems(pic As PayitemCategory, tn As TreeNode)
        Dim lvi As ListViewItem
        Dim strSourceCellName As String = ""
        Dim strSourceCellLibrary As String = ""
        Dim FoundMatch As Boolean = False
        tn.ForeColor = Color.DarkGreen
        If pic.PayItems IsNot Nothing Then
            tn.Tag = New List(Of ListViewItem)
            tn.ForeColor = Color.DarkGreen
            For Each pi As PayitemCategory.PayItem In pic.PayItems
                strSourceCellName = Trim(pi.ea.Block).ToLower
                strSourceCellLibrary = Trim(pi.ea.BlockLibrary).ToLower
                If strSourceCellName <> "" Then
                    FoundMatch = False
                    ' An empty library always leads to the scan. For example, block "stop1" with
                    ' library "" that is found in "signs.dwg" gives a row with an empty expected
                    ' library and found library "signs.dwg", and the node turns goldenrod.
                    If strSourceCellLibrary = "" OrElse Not slKnownBlocks.Contains(strSourceCellLibrary) OrElse Not CType(slKnownBlocks(strSourceCellLibrary), List(Of String)).Contains(strSourceCellName) Then
                        FoundMatch = False
                        For Each blockLibrary As String In slKnownBlocks.Keys
                            If CType(slKnownBlocks(blockLibrary), List(Of String)).Contains(strSourceCellName) Then
                                lvi = New ListViewItem(strSourceCellName)
                                lvi.SubItems.Add(strSourceCellName)
                                lvi.SubItems.Add(strSourceCellLibrary)
                                lvi.SubItems.Add(blockLibrary)
                                lvi.SubItems.Add(pi.ea.Description)
                                CType(tn.Tag, List(Of ListViewItem)).Add(lvi)
                                tn.ForeColor = Color.Goldenrod
                                MissingBlocksSignsData.Add(lvi)
                                FoundMatch = True
                            End If
                        Next
                        If Not FoundMatch Then
                            lvi = New ListViewItem(strSourceCellName)
                            lvi.SubItems.Add(strSourceCellName)
                            lvi.SubItems.Add(strSourceCellLibrary)
                            lvi.SubItems.Add("na")
                            lvi.SubItems.Add(pi.ea.Description)
                            CType(tn.Tag, List(Of ListViewItem)).Add(lvi)
                            If tn.ForeColor = Color.DarkGreen Then tn.ForeColor = Color.Red
                            MissingBlocksSignsData.Add(lvi)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes a CSV report in four sections. The first lists misplaced or missing blocks, minus
    ''' exceptions. The second lists the reverse-compare rows, unfiltered. The third lists the full
    ''' contents of every library named in those rows. The fourth lists library blocks absent from
    ''' the dump, minus exceptions. Within a row, only the description column has its commas
    ''' removed.
    ''' </summary>
    Public Sub SaveData(FileName As String)
        Dim strLine As String = ""
        Dim bList As New List(Of String)
        Using srBlocks As New StreamWriter(FileName)
            srBlocks.WriteLine("Blocks missing or mis-placed")
            srBlocks.WriteLine("Block Title,Block Name,Expected Library,Found in Library,Description")
            For Each lvi As ListViewItem In MissingBlocksSignsData
                ' The Name column is trimmed and upper-cased to match the form of the names in
                ' lstBlockExceptions.
                If Not lstBlockExceptions.Contains(Trim(lvi.SubItems(ResultColumn.Name).Text).ToUpper) Then
                    ' Commas in the description become spaces so that each row keeps exactly five
                    ' CSV fields.
                    strLine = lvi.SubItems(ResultColumn.Description).Text.Replace(",", " ")
                    srBlocks.WriteLine(lvi.SubItems(ResultColumn.Title).Text & "," & lvi.SubItems(ResultColumn.Name).Text & "," _
                                    & lvi.SubItems(ResultColumn.Missing).Text & "," & lvi.SubItems(ResultColumn.Found).Text & "," & strLine)
                    Dim strFileOrignial = Trim(lvi.SubItems(ResultColumn.Missing).Text)
                    Dim strFileFound = Trim(lvi.SubItems(ResultColumn.Found).Text)
                    ' Collects every library named in the report. An expected library is added
                    ' when it is not empty, and a found library when it is not "na". For example,
                    ' a row expecting "signs.dwg" and found "na" adds only "signs.dwg". Expected
                    ' names from the settings file keep their original case.
                    If strFileOrignial <> "" AndAlso Not bList.Contains(strFileOrignial) Then bList.Add(strFileOrignial)
                    If strFileFound <> "na" AndAlso Not bList.Contains(strFileFound) Then bList.Add(strFileFound)
                End If
            Next
            srBlocks.WriteLine("")
            srBlocks.WriteLine("PELTELIN.Signs.xml Data Only")
            srBlocks.WriteLine("Reverse Compare - Blocks in libraries compared to data.")
            srBlocks.WriteLine("Block Title,Block Name,Expected Library,Found in Library,Description")
            Try
                For Each lvi As ListViewItem In MissingBlocksLibraryData
                    strLine = lvi.SubItems(ResultColumn.Description).Text.Replace(",", " ")
                    srBlocks.WriteLine(lvi.SubItems(ResultColumn.Title).Text & "," & lvi.SubItems(ResultColumn.Name).Text & "," _
                                   & lvi.SubItems(ResultColumn.Missing).Text & "," & lvi.SubItems(ResultColumn.Found).Text & "," & strLine)
                    Dim strFileOrignial = Trim(lvi.SubItems(ResultColumn.Missing).Text)
                    Dim strFileFound = Trim(lvi.SubItems(ResultColumn.Found).Text)
                    If strFileOrignial <> "" AndAlso Not bList.Contains(strFileOrignial) Then bList.Add(strFileOrignial)
                    If strFileFound <> "na" AndAlso Not bList.Contains(strFileFound) Then bList.Add(strFileFound)
                Next
            Catch ex As Exception
                srBlocks.WriteLine("Error processing data.")
            End Try

            srBlocks.WriteLine("")
            srBlocks.WriteLine("All Blocks in Subject Libraries")
            srBlocks.WriteLine(",Block Names,,In Library,Status")
            Try
                For Each strLibrary As String In bList.ConvertAll(Function(l) l.ToLower).Distinct()
                    ' The SortedList indexer returns Nothing for an unknown key. Each library is
                    ' taken once, in lower case like the keys in slKnownBlocks.
                    Dim bln As List(Of String) = TryCast(slKnownBlocks(strLibrary), List(Of String))
                    If bln IsNot Nothing Then
                        ' Sort reorders the list stored in slKnownBlocks itself, so later users of
                        ' that library see it sorted.
                        bln.Sort()
                        For Each strBlockName As String In bln
                            srBlocks.WriteLine("," & strBlockName.ToUpper & ",," & strLibrary.ToUpper & ", Current")
                        Next
                    End If
                Next
            Catch ex As Exception
                srBlocks.WriteLine("Error processing data.")
            End Try

            srBlocks.WriteLine("")
            srBlocks.WriteLine("AutoCAD Block Library ")
            srBlocks.WriteLine("Reverse Compare - AutoCAD Blocks not found in MicroStation Axiom Dump")
            srBlocks.WriteLine("Block Name,Block Library")
            For Each lviPELTELINCell As ListViewItem In ExtraneousBlocks
                ' The item text is the lower-case block name, so it is upper-cased to compare
                ' against the exception list.
                If Not lstBlockExceptions.Contains(Trim(lviPELTELINCell.Text).ToUpper) Then
                    srBlocks.WriteLine(lviPELTELINCell.Text & "," & lviPELTELINCell.SubItems(1).Text)
                End If
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Fills lstBlockExceptions from a file in the application's folder, whose name comes from the
    ''' ExceptionListBlocks setting. Each line becomes one trimmed, upper-case name, and blanks and
    ''' duplicates are skipped. A missing file leaves the list empty without any message.
    ''' </summary>
    Public Sub LoadExceptionLists()
        Try
            lstBlockExceptions = New List(Of String)
            'Get path to block exceptions
            Dim blockExceptionsPath As String = Path.Combine(My.Application.Info.DirectoryPath, My.Settings.ExceptionListBlocks)
            Dim blockExceptionsFI As New FileInfo(blockExceptionsPath)
            If blockExceptionsFI.Exists Then
                Using inputSR As StreamReader = New StreamReader(blockExceptionsPath)
                    Dim strData As String = ""
                    ' The body runs once before Peek is tested. On an empty file, ReadLine returns
                    ' Nothing, and Trim turns that into "", so nothing is added.
                    Do
                        strData = Trim(inputSR.ReadLine).ToUpper
                        If strData <> "" Then
                            If Not lstBlockExceptions.Contains(Trim(strData).ToUpper) Then lstBlockExceptions.Add(strData)
                        End If
                    Loop While inputSR.Peek <> -1
                End Using
            End If
        Catch ex As Exception
            MsgBox("Error occurred reading the exception list. Reason: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds slKnownBlocks from every .dwg file directly in the library folder. Each file is
    ''' read into a separate database without opening it as a document, and the names of its block
    ''' table records are collected, excluding anonymous and layout records. If the folder cannot be
    ''' listed, the outer handler prints the error and slKnownBlocks stays empty.
    ''' </summary>
    Public Sub GetKnownBlocks()
        slKnownBlocks = New SortedList
        Dim myFilesArray As FileInfo()
        Dim myFileInfo As FileInfo
        Dim lsBlockNames As List(Of String)

        Try
            Dim myPELTELINBlocksDirectInfo As New DirectoryInfo(PELTELINBlockLibraryPath)
            myFilesArray = myPELTELINBlocksDirectInfo.GetFiles("*.dwg")
            For Each myFileInfo In myFilesArray
                ed.WriteMessage("Getting block names from " & myFileInfo.Name & vbLf)
                lsBlockNames = New List(Of String)
                ' Passing False builds an empty database ready for ReadDwgFile, and True creates
                ' it with no document. This local db hides the module's db field inside the Using
                ' block, which disposes it.
                Using db As New Database(False, True)
                    Try
                        db.ReadDwgFile(myFileInfo.FullName, FileShare.Read, True, "")
                        Dim tm As TransactionManager
                        tm = db.TransactionManager
                        ' The transaction is committed in the Finally below, so it ends whether or
                        ' not reading the block table failed.
                        Using myT As Transaction = tm.StartTransaction()
                            Try
                                Dim bt As BlockTable
                                bt = tm.GetObject(db.BlockTableId, OpenMode.ForRead, False)

                                For Each btrId As ObjectId In bt
                                    Dim btr As BlockTableRecord
                                    btr = DirectCast(tm.GetObject(btrId, OpenMode.ForRead, False), BlockTableRecord)
                                    Try
                                        If Not btr.IsAnonymous And Not btr.IsLayout Then
                                            If Not lsBlockNames.Contains(Trim(btr.Name).ToLower) Then
                                                lsBlockNames.Add(Trim(btr.Name).ToLower)
                                            End If
                                        End If
                                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                        ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                                    Catch ex As Exception
                                        ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                                    Finally
                                        btr.Dispose()
                                    End Try
                                Next
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                            Catch ex As Exception
                                ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                            Finally
                                myT.Commit()
                            End Try
                        End Using
                    Catch ex As Autodesk.AutoCAD.Runtime.Exception
                        ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                    Catch ex As Exception
                        ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
                    End Try
                End Using
                ' This Add sits outside the read handlers, so a file that fails to read still gets
                ' a key with an empty or partial list, and the routines above then report its
                ' blocks as missing. For example, "Signs.DWG" is stored under the key "signs.dwg".
                slKnownBlocks.Add(myFileInfo.Name.ToLower, lsBlockNames)
            Next

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
        Catch ex As Exception
            ed.WriteMessage(vbLf & "Error. Reason: " & ex.Message)
        End Try
    End Sub

End Module 'modMain
