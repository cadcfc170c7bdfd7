Option Compare Text
Imports System.IO
Namespace EntityManagerCore
''' <summary>
''' Carried over from the older half's UCEntityManager.XDataAndRecentFiles.vb, which this copy lacks: the Group of each listed xdata
''' item, and the File menu's recent files (tsi1 to tsi5 are declared in UCEntityManager.vb).
''' </summary>
Partial Public Class UCEntityManager

    ''' <summary>
    ''' Decides how each listed xdata item is styled and which list collects it.
    ''' </summary>
    Private Enum Group
        PELTELIN
        Adhocs
        QTO
        QTOParms
    End Enum

    ''' <summary>
    ''' Rebuilds the recent-files menu from settings File1 to File5 in that order, skipping blank or
    ''' missing paths.
    ''' </summary>
    Private Sub ToolStripDropDownButtonFile_DropDownOpening(sender As Object, e As EventArgs) Handles ToolStripDropDownButtonFile.DropDownOpening
        Dim fpath As String = ""
        Dim pathList As List(Of String) = New List(Of String)
        With ToolStripMenuItemRecentFiles
            .DropDownItems.Clear()

            fpath = Trim(GetSetting(AppName, "Files", "File1", ""))
            If fpath <> "" Then
                If New FileInfo(fpath).Exists Then
                    ' Assigning the WithEvents field connects the new item to FileOpenEventHander
                    ' through its Handles clause.
                    tsi1 = .DropDownItems.Add(fpath)
                    ' Paths are stored lower-cased so a repeat entry differing only in case is
                    ' skipped.
                    pathList.Add(fpath.ToLower)
                End If
            End If
            fpath = Trim(GetSetting(AppName, "Files", "File2", ""))
            If fpath <> "" Then
                If New FileInfo(fpath).Exists Then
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

    Public Sub FileOpenEventHander(sender As Object, e As EventArgs) Handles tsi1.Click, tsi2.Click, tsi3.Click, tsi4.Click, tsi5.Click
        Dim item As ToolStripItem = CType(sender, ToolStripItem)
        ' The menu text is the full file path.
        OpenPayitemDatabaseLoad(item.Text, False)
    End Sub

End Class
End Namespace
