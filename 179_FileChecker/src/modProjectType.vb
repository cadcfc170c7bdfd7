Module modProjectType
    Public DigitalDelivery As Boolean = True
    Public PEDDSFilesFound As Boolean = False
    ''' <summary>
    ''' Every optional tab is restored first, then those that don't apply are removed. This way
    ''' a later call after a type change leaves the right set.
    ''' </summary>
    Public Sub SetProjectType()
        ' There are several kinds of tabs.  Some (Reports Tab) are part of the design.
        ' Others, such as Sheets and Design Attributes have to be created based upon project type.
        fmain.LoadReportTreeView()


        ' Make sure anything that needs to show is showing.
        If Not fmain.TabControlMain.Contains(fmain.TabPageSheetInfo) Then
            ' Insert needs the index to be no larger than the current page count. These fixed
            ' slots assume the earlier pages are already present.
            fmain.TabControlMain.TabPages.Insert(4, fmain.TabPageSheetInfo)
        End If


        If Not fmain.TabControlMicroStation.Contains(fmain.TabPageDesignAttributes) Then
            fmain.TabControlMicroStation.TabPages.Add(fmain.TabPageDesignAttributes)
        End If

        If Not fmain.TabControlProjectFiles.Contains(fmain.TabPageSheetNDX) Then
            fmain.TabControlProjectFiles.TabPages.Insert(2, fmain.TabPageSheetNDX)
        End If

        ' Event Driver Pedds File 
        If Not fmain.TabControlMain.Contains(fmain.TabControlPeddsFiles) Then
            fmain.TabControlMain.TabPages.Insert(5, fmain.TabPagePeddsFiles)
        End If

        If Not fmain.TabControlPeddsFiles.Contains(fmain.TabPageIndexFiles) Then
            fmain.TabControlPeddsFiles.TabPages.Add(fmain.TabPageIndexFiles)
        End If

        If Not fmain.TabControlProjectFiles.Contains(frmMain.TabPageRequiredEDFiles) Then
            frmMain.TabControlProjectFiles.TabPages.Add(frmMain.TabPageRequiredEDFiles)
        End If

        ' We need to know what type of project this is before we can remove features that don't apply to its type.
        If DigitalDelivery Then

            ' The tab and its report node are removed together, and only while the tab is
            ' present. A repeat call therefore never looks up a node that is already gone.
            If fmain.TabControlMain.Contains(fmain.TabPageSheetInfo) Then
                fmain.TabControlMain.TabPages.Remove(fmain.TabPageSheetInfo)
                fmain.TreeViewReports.Nodes(TK.Reports.ToString).Nodes(TK.Sheet_Info.ToString).Remove()
            End If

            If fmain.TabControlMicroStation.Contains(fmain.TabPageDesignAttributes) Then
                fmain.TabControlMicroStation.TabPages.Remove(fmain.TabPageDesignAttributes)
                fmain.TreeViewReports.Nodes(TK.Reports.ToString).Nodes(TK.MicroStation_Files.ToString).Nodes(TK.Design_Attributes.ToString).Remove()
            End If


            If fmain.TabControlProjectFiles.Contains(fmain.TabPageSheetNDX) Then
                fmain.TabControlProjectFiles.TabPages.Remove(fmain.TabPageSheetNDX)
                fmain.TreeViewReports.Nodes(TK.Reports.ToString).Nodes(TK.Project_Files.ToString).Nodes(TK.SheetNDX_Files.ToString).Remove()
            End If

            If fmain.TabControlPeddsFiles.Contains(fmain.TabPageIndexFiles) Then
                fmain.TabControlPeddsFiles.TabPages.Remove(fmain.TabPageIndexFiles)
                fmain.TreeViewReports.Nodes(TK.Reports.ToString).Nodes(TK.Pedds_Files.ToString).Nodes(TK.Index_Files.ToString).Remove()
            End If

            If fmain.TabControlProjectFiles.Contains(frmMain.TabPageRequiredEDFiles) Then
                frmMain.TabControlProjectFiles.TabPages.Remove(frmMain.TabPageRequiredEDFiles)
                fmain.TreeViewReports.Nodes(TK.Reports.ToString).Nodes(TK.Project_Files.ToString).Nodes(TK.Required_ED_Files.ToString).Remove()
            End If

            ' Hide the Pedds tab when no Pedds files were found.
            If Not PEDDSFilesFound Then
                If fmain.TabControlMain.Contains(fmain.TabPagePeddsFiles) Then
                    fmain.TabControlMain.TabPages.Remove(fmain.TabPagePeddsFiles)
                    fmain.TreeViewReports.Nodes(TK.Reports.ToString).Nodes(TK.Pedds_Files.ToString).Remove()
                End If
            End If
        End If

    End Sub


End Module
