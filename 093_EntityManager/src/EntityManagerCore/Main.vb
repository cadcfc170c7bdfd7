' Plugs into AutoCAD as an extension application and registers the EMX command together with a set
' of selection and drawing commands. EMX builds the Entity Manager palette once: it resolves
' configuration paths from application settings, opens the log, and checks each critical file and
' folder. If any check fails, it reloads the default configuration and makes one more pass, then
' publishes the new user control's dialogs and views to shared variables. The palette's show, hide
' and focus events install or remove the AutoCAD context menus, and the remaining commands only
' forward to shared methods of UCEntityManager.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.Civil
Imports Autodesk.Civil.Settings
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports System.IO
Imports System.Reflection

Namespace EntityManagerCore
    Public Class Main
        Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
        ''' <summary>
        ''' Backing field shared by every instance, command and handler; it is assigned only inside
        ''' EMX's configuration loop, so it stays Nothing until EMX has run that far.
        ''' </summary>
        Private Shared _log As ILog

        ''' <summary>
        ''' Runs whenever AutoCAD creates an instance of this class, and stores the editor of
        ''' whichever document is active at that moment.
        ''' </summary>
        Public Sub New()
            ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("EMX")>
        Public Sub EMX()
            ' Static, so the value survives between EMX calls; it lets the saved control settings
            ' be restored only once per session.
            Static first_time As Boolean = True
            ' Both flags are reset on every EMX call, and together they limit configuration to two
            ' passes.
            Dim failed As Boolean = False
            Dim previous_failed As Boolean = False
            Try
                CreateTempFolder()
                ed_WriteMessage("Starting Entity Manager...")
                '
                ' The main palette does not exist...create and dock it in the document
                '
                If frmMain Is Nothing Then
                    ed_WriteMessage("Creating Entity Manager palette-set...")
                    ' The fixed GUID gives AutoCAD a stable identity for the palette set, so its
                    ' docking and size state can persist between sessions.
                    ps = New PaletteSet("PELTELIN Entity Manager", "EMX", New Guid("{5B0D5136-70EA-11E0-9204-24D74724019B}"))
                    ed_WriteMessage("Loading palette-set styles...")
                    ' The style values are distinct bit flags, so adding them gives the same
                    ' result as combining them with Or.
                    ps.Style = PaletteSetStyles.ShowAutoHideButton + PaletteSetStyles.ShowCloseButton +
                               PaletteSetStyles.ShowPropertiesMenu
                    ed_WriteMessage("Assigning Entity Manager icon...")
                    ps.Icon = My.Resources.QTO_TRUCK_Small
                    ed_WriteMessage("Creating Entity Manager palette-set event handler...")
                    ' The handlers are attached only inside this one-time block, so they are never
                    ' subscribed twice.
                    AddHandler ps.StateChanged, AddressOf eventHandler_PaletteSetStateChanged
                    AddHandler ps.PaletteSetMoved, AddressOf eventHander_PaletteSetMoved
                    AddHandler ps.Focused, AddressOf eventHandler_PaletteSetFocused
                    Dim status As String = ""
                    ' A non-empty status means the configuration was changed; it is logged only
                    ' after the log exists, inside the loop.
                    status = UpdateIfNeeded()
                    ed_WriteMessage("Initializing Entity Manager log...")
                    ed_WriteMessage(My.Application.Info.DirectoryPath)
                    ' First pass uses the user settings. If a check fails, the default
                    ' configuration is loaded and the loop repeats. A second failure leaves the
                    ' Sub, so there are never more than two passes.
                    Do
                        ' The alternate log file is used only when its path is non-empty, has a
                        ' directory part and that directory exists; otherwise the log name is
                        ' built from AppName. The log is recreated on each pass.
                        Dim pathfile As String = GetSettingVariablePath(My.Settings.AlternateLogFile)
                        If pathfile <> "" AndAlso IO.Path.GetDirectoryName(pathfile) <> "" AndAlso (New IO.DirectoryInfo(IO.Path.GetDirectoryName(pathfile))).Exists Then
                            Log = New ILog(pathfile)
                        Else
                            ' No directory is given here, so the file name is resolved against the
                            ' process's current directory.
                            Log = New ILog(AppName & ".Log")
                        End If
                        ed_WriteMessage("Entity Manager Log file path is " & Log.Filepath & ".")
                        If status <> "" Then
                            Log.Info("Updated application configuration settings from, """ & status & """.")
                        End If
                        Log.Info("Configuration Variables: ")
                        PELTELINProjectsPath = GetSettingVariablePath(My.Settings.PELTELINProjectsFolder) 'Users/ProjectManagers will most likely have these setup in their enviroment variables
                        Log.Debug("My.Settings.PELTELINProjectsPath = """ & My.Settings.PELTELINProjectsFolder & """")
                        Log.Info("PELTELINProjectsPath = """ & PELTELINProjectsPath & """")
                        ' A blank projects path is reported, then replaced with the user's
                        ' Documents folder so startup can continue.
                        If Trim(PELTELINProjectsPath) = "" Then
                            Log.Error("System environment variable " & My.Settings.PELTELINProjectsFolder & ", is not set.")
                            ed_WriteMessage("System environment variable " & My.Settings.PELTELINProjectsFolder & ", is not set.")
                            PELTELINProjectsPath = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                        End If

                        PELTELINSoftwareLocation = GetSettingVariablePath(My.Settings.PELTELINSoftwareLocation)
                        If Trim(PELTELINSoftwareLocation) = "" Then
                            Try
                                ' When no location is configured, it is derived from the executing
                                ' assembly by stripping three levels. For example,
                                ' C:\A\B\C\D\x.dll gives C:\A\B\C\D, then C:\A\B\C, then C:\A\B,
                                ' which is passed through AppendSlash.
                                PELTELINSoftwareLocation = AppendSlash(Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))))
                            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
                                GoTo wbailout
                            End Try
                        End If
                        ' Only a non-empty location is tested for existence; a missing folder ends
                        ' this pass through the bailout path.
                        If PELTELINSoftwareLocation <> "" Then
                            If Not (New IO.DirectoryInfo(PELTELINSoftwareLocation)).Exists Then
                                Log.Error("Critical PELTELIN software location, " & PELTELINSoftwareLocation & " does not exist.")
                                ed_WriteMessage("Critical PELTELIN software location, " & PELTELINSoftwareLocation & " does not exist.")
                                GoTo wbailout
                            End If
                        End If
                        ' The assignments below concatenate setting values straight onto this
                        ' location with no separator of their own, so relative settings resolve
                        ' under the software folder.
                        PELTELINSoftwareLocation = AppendSlash(PELTELINSoftwareLocation)
                        PELTELINBlockLibraryPath = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.PELTELINBlockLibraryFolder) 'Users/ProjectManagers will most likely have these setup in their enviroment variables
                        Log.Debug("My.Settings.PELTELINBlockLibraryFolder = """ & My.Settings.PELTELINBlockLibraryFolder & """")
                        Log.Info("PELTELINBlockLibraryFolder = " & PELTELINBlockLibraryPath & """")
                        PELTELINLayerTemplate = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.PELTELINLayerTemplateFile) 'Users/ProjectManagers will most likely have these setup in their enviroment variables
                        Log.Debug("My.Settings.PELTELINLayerTemplate = """ & My.Settings.PELTELINLayerTemplateFile & """")
                        Log.Info("PELTELINLayerTemplate = """ & PELTELINLayerTemplate & """")
                        PELTELINDatabaseFile = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.PELTELINDatabaseFile)
                        Log.Debug("My.Settings.PELTELINDatabaseFile = """ & My.Settings.PELTELINDatabaseFile & """")
                        Log.Info("PELTELINDatabaseFile = """ & PELTELINDatabaseFile & """")
                        FDOTAECDatabaseFile = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.FDOTAECDatabaseFile)
                        Log.Debug("My.Settings.FDOTAECDatabaseFile = """ & My.Settings.FDOTAECDatabaseFile & """")
                        Log.Info("FDOTAECDatabaseFile = """ & FDOTAECDatabaseFile & """")
                        ' The category title, the unit definition file and the override database
                        ' are not prefixed with the location, so their setting values are used as
                        ' given.
                        FDOTAECCategoryTitle = GetSettingVariablePath(My.Settings.FDOTAECCategoryTitle)
                        Log.Debug("My.Settings.FDOTAECCategoryTitle = """ & My.Settings.FDOTAECCategoryTitle & """")
                        Log.Info("FDOTAECCategoryTitle = """ & FDOTAECCategoryTitle & """")
                        FDOTAECCategoriesFile = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.FDOTAECCategoriesFile)
                        Log.Debug("My.Settings.FDOTAECCategoriesFile = """ & My.Settings.FDOTAECCategoriesFile & """")
                        Log.Info("FDOTAECCategoriesFile = """ & FDOTAECCategoriesFile & """")
                        PELTELINIntellAssemblyTargetsFile = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.PELTELINIntellAssemblyTargetsFile)
                        Log.Debug("My.Settings.PELTELINIntellAssemblyTargetsFile = """ & My.Settings.PELTELINIntellAssemblyTargetsFile & """")
                        Log.Info("PELTELINIntellAssemblyTargetsFile = """ & PELTELINIntellAssemblyTargetsFile & """")
                        ZalroRaReferenceGuide = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.ZalroRaReferenceGuide)
                        Log.Debug("My.Settings.ZalroRaReferenceGuide = """ & My.Settings.ZalroRaReferenceGuide & """")
                        Log.Info("ZalroRaReferenceGuide = """ & ZalroRaReferenceGuide & """")
                        PELTELINRuleStandardsFile = PELTELINSoftwareLocation & GetSettingVariablePath(My.Settings.PELTELINRuleStandardsFile)
                        Log.Debug("My.Settings.PELTELINRuleStandardsFile = """ & My.Settings.PELTELINRuleStandardsFile & """")
                        Log.Info("PELTELINRuleStandardsFile = """ & PELTELINRuleStandardsFile & """")
                        UnitDefinitionFile = GetSettingVariablePath(My.Settings.UnitDefinitionFile)
                        Log.Debug("My.Settings.UnitDefinitionFile = """ & My.Settings.UnitDefinitionFile & """")
                        Log.Info("UnitDefinitionFile = """ & UnitDefinitionFile & """")
                        OverrideDatabaseFile = GetSettingVariablePath(My.Settings.OverrideDatabaseFile)
                        Log.Debug("My.Settings.OverrideDatabaseFile = """ & My.Settings.OverrideDatabaseFile & """")
                        Log.Info("OverrideDatabaseFile = """ & OverrideDatabaseFile & """")
                        '
                        ' PELTELINDatabaseFile and PELTELINRuleStandardsFile are critical files
                        '
                        If Trim(PELTELINLayerTemplate) = "" OrElse Not (New FileInfo(PELTELINLayerTemplate)).Exists Then
                            Log.Error("Critical PELTELIN layer template, " & PELTELINLayerTemplate & " does not exist.")
                            ed_WriteMessage("Critical PELTELIN layer template, " & PELTELINLayerTemplate & " does not exist.")
                            GoTo wbailout
                        Else
                            ' A blank override means none is configured. A missing one only
                            ' produces a warning and never fails the pass.
                            If Trim(OverrideDatabaseFile) <> "" Then
                                If Not (New FileInfo(OverrideDatabaseFile)).Exists Then
                                    Log.Error("Custom Override database, " & OverrideDatabaseFile & " does not exist.")
                                    ed_WriteMessage("Custom override database, " & OverrideDatabaseFile & " does not exist.")
                                    Log.Warn(vbLf & "Ignoring Custom Override database, " & OverrideDatabaseFile & ".")
                                    ed_WriteMessage("Ignoring custom override database, " & OverrideDatabaseFile & ".")
                                Else
                                    ' An existing override database is logged; the rule standards,
                                    ' block library, pay item, AEC, categories and IntellAssembly
                                    ' targets checks still run.
                                    Log.Info("Using Custom Override database, " & OverrideDatabaseFile & ".")
                                End If
                            End If
                            If Trim(PELTELINRuleStandardsFile) = "" OrElse Not (New FileInfo(PELTELINRuleStandardsFile)).Exists Then
                                Log.Error("Critical PELTELIN Rule Standards database, " & PELTELINRuleStandardsFile & " does not exist.")
                                ed_WriteMessage("Critical PELTELIN rule standards database, " & PELTELINRuleStandardsFile & " does not exist.")
                                GoTo wbailout
                            Else
                                If Trim(PELTELINBlockLibraryPath) = "" OrElse Not (New IO.DirectoryInfo(PELTELINBlockLibraryPath)).Exists Then
                                    Log.Error("Critical PELTELIN Block Library folder, " & PELTELINBlockLibraryPath & " does not exist.")
                                    ed_WriteMessage("Critical PELTELIN block library folder, " & PELTELINBlockLibraryPath & " does not exist.")
                                    GoTo wbailout
                                Else
                                    If Trim(PELTELINDatabaseFile) = "" OrElse Not (New FileInfo(PELTELINDatabaseFile)).Exists Then
                                        Log.Error("Critical PELTELIN Pay Item database, " & PELTELINDatabaseFile & " does not exist.")
                                        ed_WriteMessage("Critical PELTELIN pay items database, " & PELTELINDatabaseFile & " does not exist.")
                                        GoTo wbailout
                                    Else
                                        If Trim(FDOTAECDatabaseFile) = "" OrElse Not (New FileInfo(FDOTAECDatabaseFile)).Exists Then
                                            Log.Error("Critical PELTELIN AEC Pay Item database, " & FDOTAECDatabaseFile & " does not exist.")
                                            ed_WriteMessage("Critical PELTELIN AEC pay items database, " & FDOTAECDatabaseFile & " does not exist.")
                                            GoTo wbailout
                                        Else
                                            If Trim(FDOTAECCategoriesFile) = "" OrElse Not (New FileInfo(FDOTAECCategoriesFile)).Exists Then
                                                Log.Error("Critical PELTELIN AEC Pay Items Categories file, " & FDOTAECCategoriesFile & " does not exist.")
                                                ed_WriteMessage("Critical PELTELIN AEC pay items categories file, " & FDOTAECCategoriesFile & " does not exist.")
                                                GoTo wbailout
                                            Else
                                                If Trim(PELTELINIntellAssemblyTargetsFile) = "" OrElse Not (New FileInfo(PELTELINIntellAssemblyTargetsFile)).Exists Then
                                                    Log.Error("Critical PELTELIN IntellAssembly Targets, " & PELTELINIntellAssemblyTargetsFile & " does not exist.")
                                                    ed_WriteMessage("Critical PELTELIN IntellAssembly targets, " & PELTELINIntellAssemblyTargetsFile & " does not exist.")
                                                    GoTo wbailout
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' Reached only when every check passes; leaving here skips the bailout
                        ' block, so failed stays False for this pass.
                        Exit Do
' Entered only through GoTo from a failed check, because normal flow leaves the loop at the Exit
' Do above.
wbailout:
                        Beep()
                        failed = True
                        Log.Error("User Configuration Settings failed")
                        ed_WriteMessage("Loading default configuration...")
                        ' The returned status replaces the earlier one, so the next pass logs
                        ' where the default configuration came from.
                        status = ReadMappedExeConfigurationFile()
                        Log.Info("Loaded Default Configuration.")
                        Log.Info("Restarting Entity Manager.")
                        ed_WriteMessage("Attempting to restart Entity Manager...")
                        ' On the second failure the command stops before the control is created.
                        ' The palette set made above then holds no palette, and Ready is not
                        ' printed.
                        If previous_failed = True Then
                            ed_WriteMessage("Entity Manager failed to start.")
                            Exit Sub
                        Else
                            previous_failed = True
                        End If
                    Loop While failed
                    Log.Info("Command method for Entity Manager invoked successfully.")
                    ' The control is created only after a successful pass. Its dialogs, tree view
                    ' and list views are copied into shared variables so other code can reach them
                    ' without holding the control; both the open and the custom dialog variables
                    ' take the same open-file dialog.
                    frmMain = New UCEntityManager
                    odDatabase = frmMain.OpenFileDialogPayitemsDatabase
                    cdDatabase = frmMain.OpenFileDialogPayitemsDatabase
                    cdDatabaseSave = frmMain.SaveFileDialogPayitemsCustomDatabase
                    cdDatabaseExport = frmMain.SaveFileDialogExportPayitems
                    tvPayitems = frmMain.TreeViewPayitems
                    lvPayitems = frmMain.ListViewPayitems
                    lvFilteredPayitems = frmMain.ListViewFilteredPayitems
                    '
                    ' Set some default information for the palette-set
                    '
                    ps.Size = New System.Drawing.Size(400, 550)
                    ps.Add("Entity Manager", frmMain)
                End If

                ' Runs on every EMX call, so invoking the command again reshows a palette that was
                ' hidden or closed.
                ps.Visible = True

                '
                ' Now install the Entity Manager context menus since it is now in view...
                '
                InstallAutoCADContextMenus()

                ' Restores the control settings only on the first run in the session that gets
                ' this far; a run that failed configuration leaves first_time True.
                If first_time Then
                    first_time = False
                    frmMain.RestoreUCEntityManagerSettings()
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
            ed_WriteMessage("Ready")
        End Sub

        ''' <summary>
        ''' UsePickSet lets the command read objects selected before it was started, and Redraw
        ''' keeps that pick-first or grip set from being cleared when it is read. The same flags are
        ''' used on each selection command below.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_IdentifyEntity", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_IndentifyEntity()
            UCEntityManager.IdentifyEntity_Command(False)
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_IdentifyAreaFromLabel", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_IndentifyAreaFromLabel()
            UCEntityManager.IndentifyAreaFromLabel_Command()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_DeleteLabelArea", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_DeleteLabelArea()
            UCEntityManager.DeleteLabelArea_Command()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_EditEntityData", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_EditEntityData()
            UCEntityManager.EditEntityData_Command()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_MatchProperties", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_MatchProperties()
            UCEntityManager.MatchProperties_Command()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_AppendsPayitems", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_AssignsPayitems()
            UCEntityManager.AppendsPayitems_Command()
        End Sub


        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_RemovePayItems", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_RemovePayItems()
            UCEntityManager.RemovePayitems_Command()
        End Sub

        ''' <summary>
        ''' Forwards to ListCurrentSelectionSetObjects rather than to UCEntityManager, and uses the
        ''' same pick-set flags.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_DebugSelection", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_DebugSelection()
            ListCurrentSelectionSetObjects()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_ReplacesPayitems", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_ReplacesPayitems()
            UCEntityManager.ReplacesPayitems_Command()
        End Sub

        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Fill_Region", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_FillRegion()
            UCEntityManager.FillRegion_Command()
        End Sub


        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_RemovesAllPayitemData", CommandFlags.UsePickSet Or CommandFlags.Redraw)>
        Public Sub EMX_RemovesAllPayitemData()
            UCEntityManager.RemovesAllPayitemData_Command()
        End Sub

        ''' <summary>
        ''' The drawing commands carry no flags, so a pre-selection is not passed to them; each one
        ''' only forwards to its UCEntityManager method.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_line")>
        Public Sub EMX_Draw_line()
            UCEntityManager.Draw_line()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_pline")>
        Public Sub EMX_Draw_pline()
            UCEntityManager.Draw_pline()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_polygon")>
        Public Sub EMX_Draw_polygon()
            UCEntityManager.Draw_polygon()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_circle")>
        Public Sub EMX_Draw_circle()
            UCEntityManager.Draw_circle()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_spline")>
        Public Sub EMX_Draw_spline()
            UCEntityManager.Draw_spline()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_rectangle")>
        Public Sub EMX_Draw_rectangle()
            UCEntityManager.Draw_retangle()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_arc")>
        Public Sub EMX_Draw_arc()
            UCEntityManager.Draw_arc()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_ellipse")>
        Public Sub EMX_Draw_ellipse()
            UCEntityManager.Draw_ellipse()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_ellipse_a")>
        Public Sub EMX_Draw_ellipse_a()
            UCEntityManager.Draw_ellipse_a()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_block")>
        Public Sub EMX_Draw_block()
            UCEntityManager.Draw_block()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_offset")>
        Public Sub EMX_Draw_offset()
            UCEntityManager.Draw_offset()
        End Sub
        <Autodesk.AutoCAD.Runtime.CommandMethod("PELTELIN_EMX_Draw_mline")>
        Public Sub EMX_Draw_mline()
            UCEntityManager.Draw_mline()
        End Sub

        ''' <summary>
        ''' A simple wrapper over _log, so code outside this class can read the log or swap it for
        ''' another.
        ''' </summary>
        Public Shared Property Log As ILog
            Set(value As ILog)
                _log = value
            End Set
            Get
                Return _log
            End Get
        End Property

        ''' <summary>
        ''' Runs when AutoCAD loads the assembly and only prints a message; all configuration waits
        ''' until EMX is run.
        ''' </summary>
        Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
            ed_WriteMessage("Loading PELTELIN Entity Manager...")
        End Sub

        ''' <summary>
        ''' Errors from ApplicationExit are logged and swallowed, so the context menus are still
        ''' removed afterwards.
        ''' </summary>
        Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
            'we are shutting down AutoCAD
            Try
                ApplicationExit()
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
            RemoveAutoCADContextMenus()
        End Sub

        ''' <summary>
        ''' Reinstalls the context menus only when the palette is rolled up while it receives focus;
        ''' other focus changes do nothing.
        ''' </summary>
        Public Sub eventHandler_PaletteSetFocused(ByVal sender As Object, ByVal eArgs As PaletteSetFocusedEventArgs)

            Try
                If ps.RolledUp Then
                    InstallAutoCADContextMenus()
                End If
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Compares the new state's name in upper case: Hide removes the context menus, Show
        ''' installs them, and any other state is ignored.
        ''' </summary>
        Public Sub eventHandler_PaletteSetStateChanged(ByVal sender As Object, ByVal eArgs As PaletteSetStateEventArgs)

            Try
                Select Case eArgs.NewState.ToString.ToUpper
                    Case "HIDE"
                        Log.Info(System.Reflection.MethodBase.GetCurrentMethod.Name & ": hide")
                        RemoveAutoCADContextMenus()
                    Case "SHOW"
                        Log.Info(System.Reflection.MethodBase.GetCurrentMethod.Name & ": show")
                        InstallAutoCADContextMenus()
                End Select
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            Catch ex As System.Exception
                Log.Error("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Subscribed in EMX, but the body is empty, so moving the palette has no effect.
        ''' </summary>
        Public Sub eventHander_PaletteSetMoved(ByVal sender As Object, ByVal eArgs As PaletteSetMoveEventArgs)

        End Sub
    End Class
End Namespace
