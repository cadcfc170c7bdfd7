' Reads a drawing object's extended data, keeps only the blocks that belong to a few known
' registered applications, and shows them as name/value rows in the properties list. Along the way
' it collects pay item codes into PayItems. RefreshProperties gets string pairs either from the
' passed buffer or from the current object and hands them to FilterXDataAppsItems, which also
' refills the application combo box; it then styles each row by its application's group and echoes
' the collected pay items to the editor command line. The same class fills the recent-files menu
' from stored settings and opens a file when its entry is clicked. Option Compare Text makes every
' plain string comparison here, including the Select Case tests, ignore case.
Option Compare Text
Imports System.IO
Imports Autodesk.AutoCAD.DatabaseServices
Namespace EntityManager
Partial Public Class UCEntityManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Decides how a row is styled, according to the application block it came from.
    ''' </summary>
    Private Enum Group
        PELTELIN
        Adhocs
        QTO
        QTOParms
    End Enum

    ''' <summary>
    ''' Rebuilds the properties list and PayItems from _rb when one is given, otherwise from the
    ''' current object's XData, and returns PayItems. When LoadRegAppNames is False, the combo box
    ''' is left as it is.
    ''' </summary>
    Public Function RefreshProperties(Optional ByVal _rb As ResultBuffer = Nothing,
                                      Optional ByVal LoadRegAppNames As Boolean = True) As Collection
        ' Starting as QTO means a row that comes before any recognized header gets no group
        ' styling.
        Dim LastGroup As Group = Group.QTO
        Dim selectedRegAppStrings As StringPairs = New StringPairs
        Dim _sPairs As StringPairs = New StringPairs
        Dim ListListViewItemsQTOParms As List(Of ListViewItem) = New List(Of ListViewItem)
        Dim _listViewItemsAdhocs As List(Of ListViewItem) = New List(Of ListViewItem)

        ' Reentry guard: a call made while another is still running returns the current PayItems
        ' without rebuilding anything.
        Static isRunning As Boolean = False
        Try
            If isRunning Then
                Return PayItems
            Else
                isRunning = True
            End If
            PayItems.Clear()
            ListViewProperties.Items.Clear()

            If _rb Is Nothing Then
                'If null, make sure there is a current entity
                If CurrentObjectID.IsNull Then
                    ' With no buffer and no object, the combo box is still reset and the list
                    ' stays empty; Exit Try jumps to the guard reset below.
                    FilterXDataAppsItems(New StringPairs, True)
                    Exit Try
                Else
                    _sPairs = XDataToStringPairs(GetXDataFromObject(CurrentObjectID))
                End If
            Else
                _sPairs = XDataToStringPairs(_rb)
            End If
            If Not CurrentObjectID = Nothing Then
                ' Records which object the displayed rows belong to.
                ListViewProperties.Tag = CurrentObjectID
            End If

            selectedRegAppStrings = FilterXDataAppsItems(_sPairs, LoadRegAppNames)
            Dim newItemH1 As Boolean = False
            Dim itemtext As String
            Dim itemvalue As String

            ' Each header pair (an application name) starts a new group and is shown in bold; the
            ' pairs after it inherit that group until the next header.
            For Each membStr As myStringPair In selectedRegAppStrings
                Select Case membStr.String2
                    Case "ZalroRa"
                        LastGroup = Group.PELTELIN
                        newItemH1 = True
                    Case "AeccUiQTOPayItemFormulaParameters"
                        LastGroup = Group.QTOParms
                        newItemH1 = True
                    Case "AeccUiQTOEntityPayItemData", "AeccUiQTOPayItemFormulaExpression"
                        LastGroup = Group.QTO
                        newItemH1 = True
                End Select
                ' A row whose text contains "adhoc" is styled as Adhocs for that row only; see the
                ' reset after the Select.
                If InStr(membStr.String2, "adhoc", CompareMethod.Text) <> 0 Then LastGroup = Group.Adhocs

                ' Splits the raw text at "=" into the label and the value cells.
                itemtext = getValueByIndex(membStr.String2, 0, "=")
                itemvalue = getValueByIndex(membStr.String2, 1, "=")
                ' When both parts come back the same and are nonblank, the pair's first string is
                ' used as the label instead.
                If itemtext = itemvalue And Not itemvalue = "" Then itemtext = membStr.String1
                Dim listitem As ListViewItem = Me.ListViewProperties.Items.Add(itemtext)
                listitem.BackColor = BackColorNormal
                listitem.ForeColor = ForeColorNormal
                If InStr(membStr.String2, "PayItem=", CompareMethod.Text) <> 0 Then
                    _listViewItemsAdhocs.Add(listitem)
                End If
                'If RegApp requires xdata id item then set it bold if it is first after the RegappName.
                If newItemH1 Then
                    'Bold the first item.
                    listitem.Font = New Font(listitem.Font, FontStyle.Bold)
                Else
                    listitem.Font = New Font(listitem.Font, FontStyle.Regular)
                End If
                Dim ListViewSubItemV1 As ListViewItem.ListViewSubItem
                ' Without this setting, the subitem's own colors and font would be ignored and the
                ' row style would apply.
                listitem.UseItemStyleForSubItems = False
                ListViewSubItemV1 = listitem.SubItems.Add(itemvalue)
                ListViewSubItemV1.BackColor = BackColorData
                ListViewSubItemV1.ForeColor = ForeColorNormal

                Select Case LastGroup
                    Case Group.Adhocs
                        _listViewItemsAdhocs.Add(listitem)
                    ' Example: "PayItem=123" under ZalroRa gives an italic label and a blue,
                    ' underlined value, and adds "123" to PayItems; "PayItem= " adds nothing.
                    Case Group.PELTELIN
                        ' PELTELIN pay item codes are styled like links, and nonblank ones are
                        ' collected for the command line.
                        If InStr(membStr.String2, "PayItem=", CompareMethod.Text) <> 0 Then
                            listitem.Font = New Font(listitem.Font, FontStyle.Italic)
                            ListViewSubItemV1.ForeColor = Color.Blue
                            ListViewSubItemV1.Font = New Font(ListViewSubItemV1.Font, FontStyle.Underline)
                            ListViewSubItemV1.BackColor = BackColorNormal
                            If Trim(itemvalue) <> "" Then
                                PayItems.Add(itemvalue)
                            End If
                        End If
                    Case Group.QTOParms
                        ListListViewItemsQTOParms.Add(listitem)
                    Case Group.QTO

                    Case Else
                        listitem.ForeColor = Color.DarkRed
                End Select
                ' After an adhoc row, later rows are treated as PELTELIN even if the previous
                ' header was a QTO one.
                If LastGroup = Group.Adhocs Then LastGroup = Group.PELTELIN
                ' Only the header row reaches this branch; its value cell is set to italic on the
                ' normal background.
                If newItemH1 Then
                    'reset Value for next group
                    newItemH1 = False
                    ListViewSubItemV1.BackColor = BackColorNormal
                    ListViewSubItemV1.Font = New Font(ListViewSubItemV1.Font, FontStyle.Italic)
                End If
            Next
            If ListViewProperties.Items.Count > 0 Then
                ' Starting with a line feed puts the list on fresh lines; PayItems {"A","B"}
                ' prints as line feed, A, line feed, B, line feed.
                Dim pName As String = vbLf
                For Each item In PayItems
                    pName &= item.ToString & vbLf
                Next
                ed.WriteMessage(pName)
                TabControl1.SelectedTab = TabPageXData
            End If

        Catch ex As Autodesk.AutoCAD.Runtime.Exception
            ' The AutoCAD exception is caught before System.Exception, so it is handled by this
            ' clause; both clauses only log, so control still reaches the guard reset.
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)

        Catch ex As System.Exception
            Main.Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)

        End Try
        ' Runs after normal completion, after Exit Try and after a caught exception, so the next
        ' call is never blocked.
        isRunning = False
        Return PayItems
    End Function

    ''' <summary>
    ''' Keeps only the pairs that belong to the known application blocks and, when LoadRegAppNames
    ''' is True, lists those applications in the combo box after the "All pay item data" entry.
    ''' </summary>
    Public Function FilterXDataAppsItems(ByVal sPairs As StringPairs, ByVal LoadRegAppNames As Boolean) As StringPairs
        Dim selectedRegAppStrings As StringPairs = New StringPairs
        Dim loadAppString As Boolean = False

        If LoadRegAppNames Then
            ComboBoxRegAppNames.Items.Clear()
            ComboBoxRegAppNames.Items.Add("All pay item data")
        End If

        ' A Nothing input returns an empty result; if the combo box was just reset, it is left
        ' without a selection.
        If sPairs Is Nothing Then
            Return New StringPairs
        Else
            'First string is RegAppName
            For Each membStr As myStringPair In sPairs
                ' Code "1001" marks the start of an application's block and switches copying on or
                ' off for every pair up to the next "1001". Pairs that come before the first
                ' marker are dropped because loadAppString starts as False.
                If membStr.String1 = "1001" Then
                    Select Case membStr.String2
                        Case "ZalroRa"
                            loadAppString = True
                            If LoadRegAppNames Then ComboBoxRegAppNames.Items.Add(membStr.String2)
                        Case "AeccUiQTOPayItemFormulaParameters", "AeccUiQTOPayItemFormulaExpression"
                            loadAppString = True
                            If LoadRegAppNames Then ComboBoxRegAppNames.Items.Add(membStr.String2)
                        Case "AeccUiQTOEntityPayItemData"
                            loadAppString = True
                            If LoadRegAppNames Then ComboBoxRegAppNames.Items.Add(membStr.String2)
                        Case Else
                            ' Example: (1001,ZalroRa),(1000,a),(1001,Other),(1000,b) keeps only
                            ' the first two pairs, because the Other block is switched off here.
                            loadAppString = False
                            Continue For
                    End Select
                End If
                ' The header pair of a kept block is copied too, so RefreshProperties sees the
                ' application name and can start a group.
                If loadAppString Then selectedRegAppStrings.Add(membStr)
            Next
            ' Selects "All pay item data", the first entry added above.
            If LoadRegAppNames Then ComboBoxRegAppNames.SelectedIndex = 0
            Return selectedRegAppStrings
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the recent-files submenu from stored settings File1 to File5 each time the File
    ''' menu opens.
    ''' </summary>
    Private Sub ToolStripDropDownButtonFile_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripDropDownButtonFile.DropDownOpening
        Dim fpath As String = ""
        Dim pathList As List(Of String) = New List(Of String)
        With ToolStripMenuItemRecentFiles
            .DropDownItems.Clear()

            ' A stored path is skipped when it is blank or when the file no longer exists on disk.
            fpath = Trim(GetSetting(AppName, "Files", "File1", ""))
            If fpath <> "" Then
                If New FileInfo(fpath).Exists Then
                    ' Assigning to tsi1 links the new item to FileOpenEventHander.
                    tsi1 = .DropDownItems.Add(fpath)
                    pathList.Add(fpath.ToLower)
                End If
            End If
            fpath = Trim(GetSetting(AppName, "Files", "File2", ""))
            If fpath <> "" Then
                If New FileInfo(fpath).Exists Then
                    ' Lowercased paths drop duplicates that differ only in case; the first stored
                    ' occurrence is kept.
                    If Not pathList.Contains(fpath.ToLower) Then
                        tsi2 = .DropDownItems.Add(fpath)
                        pathList.Add(fpath.ToLower)
                    End If
                End If
            End If
            fpath = Trim(GetSetting(AppName, "Files", "File3", ""))
            If fpath <> "" Then
                If New FileInfo(fpath).Exists Then
                    If Not pathList.Contains(fpath.ToLower) Then
                        tsi3 = .DropDownItems.Add(fpath)
                        pathList.Add(fpath.ToLower)
                    End If
                End If
            End If
            fpath = Trim(GetSetting(AppName, "Files", "File4", ""))
            If fpath <> "" Then
                If New FileInfo(fpath).Exists Then
                    If Not pathList.Contains(fpath.ToLower) Then
                        tsi4 = .DropDownItems.Add(fpath)
                        pathList.Add(fpath.ToLower)
                    End If
                End If
            End If
            fpath = Trim(GetSetting(AppName, "Files", "File5", ""))
            If fpath <> "" Then
                If New FileInfo(fpath).Exists Then
                    If Not pathList.Contains(fpath.ToLower) Then
                        tsi5 = .DropDownItems.Add(fpath)
                        pathList.Add(fpath.ToLower)
                    End If
                End If
            End If

        End With


    End Sub

    ''' <summary>
    ''' Each recent-file item's text is its full path, so the clicked item's text is passed straight
    ''' to the loader.
    ''' </summary>
    Public Sub FileOpenEventHander(sender As Object, e As EventArgs) Handles tsi1.Click, tsi2.Click, tsi3.Click, tsi4.Click, tsi5.Click
        Dim item As ToolStripItem = CType(sender, ToolStripItem)
        OpenPayitemDatabaseLoad(item.Text, False)
    End Sub

End Class
End Namespace
