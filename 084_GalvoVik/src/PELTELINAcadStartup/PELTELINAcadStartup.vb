' Loads into AutoCAD as an extension application and command class that keeps a set of drawing
' settings fixed through events and commands. Initialize subscribes handlers for system-variable
' changes, document switches and drawing open, then writes relative-path registry values, which
' Terminate writes again. The system-variable handler queues a ribbon command when the peltelin
' tab is missing after a workspace switch, and resets current-property variables to ByLayer when
' the layer changes. Commands purge and reload annotation scales read from PELTELINScales.xml,
' apply a named layer filter from LISP, log all system variables, and list a picked entity's
' properties in a form.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports System.ComponentModel
Imports Autodesk.AutoCAD.EditorInput
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml.Serialization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Geometry
Imports System.Reflection

<Assembly: CommandClass(GetType(GalvoVik.PELTELINAcadStartup.PELTELINAcadStartup))>
<Assembly: ExtensionApplication(GetType(GalvoVik.PELTELINAcadStartup.PELTELINAcadStartup))>

Namespace PELTELINAcadStartup

''' <summary>
''' The assembly attributes above register this class both as the command class and as the extension
''' application. AutoCAD therefore calls Initialize on load and Terminate on unload, and finds its
''' CommandMethod and LispFunction members.
''' </summary>
Public Class PELTELINAcadStartup
	Implements IExtensionApplication

    ''' <summary>
    ''' Used only as the start of the profile folder name in the XAttach dialog registry key, where
    ''' setRelativePathPreference joins it with "acad" or "c3d".
    ''' </summary>
    Public Const workspace As String = "PELTELIN2025" 

    ''' <summary>
    ''' Runs for every system-variable change while subscribed. Names are matched by lowercase
    ''' substring, so any variable whose name contains "wscurrent" or "clayer" triggers the matching
    ''' block, and the two blocks are checked independently.
    ''' </summary>
    Public Shared Sub appSysVarChanged(ByVal senderObj As Object, ByVal sysVarChEvtArgs As Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim found As Boolean = False
        ' After a workspace switch, look for a ribbon tab titled "peltelin" in any case. If none
        ' exists, fdotribbon is queued, and its trailing space acts as Enter.
        If sysVarChEvtArgs.Name.ToLower.Contains("wscurrent") = True Then
            Dim peltelinTab As Autodesk.Windows.RibbonTab
            Dim rb As Autodesk.Windows.RibbonControl = Autodesk.Windows.ComponentManager.Ribbon
            ' The loop does not stop at the first match, and found only moves from False to True,
            ' so the result is whether any tab matches.
            For Each peltelinTab In rb.Tabs
                If peltelinTab.Title.ToLower = "peltelin" Then
                    found = True
                End If
            Next
            ' With no active document, nothing is queued even when the tab is missing.
            If found = False AndAlso doc IsNot Nothing Then
                doc.SendStringToExecute("fdotribbon ", False, False, False)
            End If
        End If

        'When the current layer changes, set linetype, color, lineweight, plot style and transparency back to ByLayer
        If sysVarChEvtArgs.Name.ToLower.Contains("clayer") = True Then

            ' Each variable is reset in its own Try, so one rejected value is reported on the
            ' command line and the remaining resets still run.
            Try
                'linetype
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CELTYPE", "ByLayer")
            Catch ex As System.Exception
                OutputError("PELTELINAcadStartup can not set LineType to ByLayer" & vbLf)
            End Try

            Try
                'color
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CECOLOR", "ByLayer")
            Catch ex As System.Exception
                OutputError("PELTELINAcadStartup can not set Color to ByLayer" & vbLf)
            End Try

            Try
                'lineweight
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CELWEIGHT", Convert.ToInt16(-1))
            Catch ex2 As System.SystemException
                OutputError("PELTELINAcadStartup can not set LineWeight to ByLayer" & vbLf)
            End Try

            Try
                'plot style
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CPLOTSTYLE", "ByLayer")
            Catch ex2 As System.Exception
                OutputError("PELTELINAcadStartup can not set PlotStyle to ByLayer" & vbLf)
            End Try

            Try
                'transparency
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("CETRANSPARENCY", "ByLayer")
            Catch ex2 As System.Exception
                OutputError("PELTELINAcadStartup can not set Transparency to ByLayer" & vbLf)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Writes to the command line of whichever document is active at call time; callers supply the
    ''' trailing line feed.
    ''' </summary>
    Public Shared Sub OutputError(errorstring As String)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        doc.Editor.WriteMessage(errorstring)
    End Sub

    Public Sub Initialize() Implements IExtensionApplication.Initialize

        ' Application-wide, so it fires for changes in every document; Terminate removes it.
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged, AddressOf appSysVarChanged

        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.DocumentBecameCurrent, AddressOf docBecameCurrent
        ' Attached only to the document active at load time, so this line needs an active document
        ' when the add-in loads. Other drawings reach SetSystemVariables through docBecameCurrent
        ' instead.
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.EndDwgOpen, AddressOf dwgEndOpened

        Call setRelativePathPreference()
    End Sub

    ''' <summary>
    ''' Every exception is swallowed, so a failure inside SetSystemVariables stops silently at the
    ''' first variable that could not be set.
    ''' </summary>
    Private Sub dwgEndOpened(ByVal sender As Object, ByVal e As DrawingOpenEventArgs)
        Try
            If Not e Is Nothing Then
                SetSystemVariables()
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reapplies the same four variables each time a document becomes current, so values changed by
    ''' hand in a drawing are set again when it becomes current again.
    ''' </summary>
    Private Sub docBecameCurrent(ByVal senderObj As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)

        Try
            If Not e.Document Is Nothing Then
                SetSystemVariables()
            End If
        Catch
        End Try

    End Sub
    ''' <summary>
    ''' There is no per-variable Try: if one SetSystemVariable throws, the later ones are skipped,
    ''' and both callers discard the exception.
    ''' </summary>
    Private Sub SetSystemVariables()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("BINDTYPE", 1)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("PELLIPSE", 0)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LTGAPSELECTION", 1)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("SYSMON", 1)
    End Sub


    ''' <summary>
    ''' Only the system-variable handler is detached here; the document event handlers stay
    ''' attached. The registry values are written on unload as well as on load.
    ''' </summary>
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged, AddressOf appSysVarChanged

        Call setRelativePathPreference()

    End Sub

    ''' <summary>
    ''' Writes path type 0 for the XAttach dialog and for ImagePathType into the current user's
    ''' registry, under this product's root key. Each key is opened writable only if it already
    ''' exists. A missing key or any registry error leaves that value unchanged without a message,
    ''' and the two writes do not depend on each other.
    ''' </summary>
    Public Sub setRelativePathPreference()

        '--- Set Registry keys to default to Relative Path --------------------------------------------
        Dim regKey As RegistryKey

        Dim cadRegBase As String = HostApplicationServices.Current.UserRegistryProductRootKey

        ' Preferences is held as Object, so Profiles and ActiveProfile are resolved by late
        ' binding at run time.
        Dim an As Object = Autodesk.AutoCAD.ApplicationServices.Application.Preferences
        Dim profilesConfigOb As Object = an.Profiles
        Dim acadProfile As String = profilesConfigOb.ActiveProfile
        Dim acxc As String
        ' A profile name containing "acad" anywhere, in any case, selects "acad"; every other
        ' profile selects "c3d". Example key:
        ' "<root>\Profiles\PELTELIN2025c3d\Dialogs\XAttachDialog".
        If acadProfile.ToLower.Contains("acad") Then acxc = "acad" Else acxc = "c3d"

        Try
            Dim dialogKey As String = cadRegBase & "\Profiles\" & workspace & acxc & "\Dialogs\XAttachDialog"
            regKey = Registry.CurrentUser.OpenSubKey(dialogKey, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("PathType", 0, RegistryValueKind.DWord)
                regKey.Close()
            End If
        Catch ex As System.Exception
        End Try
        Try
            Dim ismKey As String = cadRegBase & "\ISM"
            regKey = Registry.CurrentUser.OpenSubKey(ismKey, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("ImagePathType", 0, RegistryValueKind.DWord)
                regKey.Close()
            End If

        Catch ex As System.Exception
        End Try


    End Sub

    ''' <summary>
    ''' Subscribes the same handler that Initialize already subscribes. Each AddHandler adds another
    ''' registration, so running this while subscribed makes every change handled twice.
    ''' LayerSyncStop removes one registration per run.
    ''' </summary>
    <CommandMethod("LayerSyncStart")>
    Public Sub AddAppEvent()
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged, AddressOf appSysVarChanged
    End Sub
    <CommandMethod("LayerSyncStop")>
    Public Sub RemoveAppEvent()
        Try
            RemoveHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.SystemVariableChanged, AddressOf appSysVarChanged
        Catch ex As System.Exception
            MsgBox("Error: " & ex.Message)
        End Try
    End Sub

    <CommandMethod("PELTELINAcadStartupVersion")>
    Public Sub PELTELINAcadStartupVersion()
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Reports the version of this add-in's assembly, not AutoCAD's.
        doc.Editor.WriteMessage("PELTELINAcadStartup Version: " & My.Application.Info.Version.ToString)
    End Sub

#Region "Xattach Path Manager"

    ''' <summary>
    ''' Attaches XAttachCommand to CommandEnded of the active document only. Each run adds another
    ''' handler, so the message box then appears once per run whenever a matching command ends in
    ''' that drawing.
    ''' </summary>
    <CommandMethod("SetRelativePathPref", CommandFlags.NoBlockEditor)>
    Public Shared Sub AddCommandEvent()
        AddHandler Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.CommandEnded, AddressOf XAttachCommand
    End Sub


    ''' <summary>
    ''' GlobalCommandName is the non-localized name, so the check does not depend on the UI
    ''' language. Any name containing "xattach" in any case, e.g. "XATTACH", is shown in a message
    ''' box.
    ''' </summary>
    Shared Sub XAttachCommand(sender As Object, e As CommandEventArgs)
        Try
            If e.GlobalCommandName.ToLower.Contains("xattach") Then
                MsgBox(e.GlobalCommandName)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the first box on every call, then a second box only for attach, overlay or resolve
    ''' operations; Or evaluates all three comparisons.
    ''' </summary>
    Shared Sub CommandStarted(sender As Object, e As Autodesk.AutoCAD.DatabaseServices.XrefVetoableSubCommandEventArgs)
        MsgBox("CommandStarted")
        Try
            If e.xrefOp = XrefOperation.Attach Or e.xrefOp = XrefOperation.Overlay Or
                e.xrefOp = XrefOperation.Resolve Then
                MsgBox("XAttach command: " & e.xrefOp)
            End If
        Catch ex As System.Exception
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Sets QAFLAGS to 2 and shows the log file name, then queues three strings that run in order
    ''' after this command returns. They turn the log file on, send a LISP call to SETVAR with "?"
    ''' and "*" to list the variables, and turn the log file off. The listing therefore lands in the
    ''' LOGFILENAME file after the message box is closed.
    ''' </summary>
    <CommandMethod("saveTheVars")>
    Public Sub saveVars()
        Dim logfilename As String = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("LOGFILENAME")
        MsgBox("Varibles saved in " & logfilename)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("QAFLAGS", 2)

        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_.LOGFILEON ", False, False, False)
        Dim spaceStr As String = "(command""_setvar""""?""""*"")" & vbCrLf
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(spaceStr, False, False, False)
        Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute("_.LOGFILEOFF ", False, False, False)
    End Sub

    <CommandMethod("ResetRoadwayScales")>
    Public Sub ResetRoadwayScales()
        Call ResetScales("Roadway")
    End Sub
    <CommandMethod("ResetStructuresScales")>
    Public Sub ResetStructuresScales()
        Call ResetScales("Structures")
    End Sub
    ''' <summary>
    ''' addScale matches discipline by substring, so "Roadway" and "Structures" select the matching
    ''' list. Purge and add run twice. The second purge erases the scales from the first add that
    ''' nothing references yet, and the second add recreates them, because addScale skips only names
    ''' that are already present.
    ''' </summary>
    Public Sub ResetScales(ByVal discipline As String)
        ' PELTELINScales.xml is looked for next to the add-in assembly.
        Dim startFolder = My.Application.Info.DirectoryPath

        Dim SCALESXMLFile As New IO.FileInfo(startFolder & "\PELTELINScales.xml")
        If SCALESXMLFile.Exists Then
            ' When the file cannot be parsed, Read shows its own message and returns Nothing.
            ' addScale then fails on the Nothing and reports the error on the command line, while
            ' both purges still run.
            Dim scales As PELTELINScales = PELTELINScales.Read(SCALESXMLFile.FullName)
            Call DeleteUnusedScales()
            addScale(scales, discipline)
            Call DeleteUnusedScales()
            addScale(scales, discipline)
        Else
            MsgBox("Error in settings scales: " & vbLf & "PELTELINScales.xml file not found", vbOKOnly + vbInformation, "File Error")
        End If
    End Sub

    <CommandMethod("PurgeScales")>
    Public Sub DeleteUnusedScales()
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Dim ocMan As ObjectContextManager = db.ObjectContextManager
        If Not ocMan Is Nothing Then
            Dim ocColl As ObjectContextCollection = ocMan.GetContextCollection("ACDB_ANNOTATIONSCALES")
            If Not ocColl Is Nothing Then
                Dim oidColl As New ObjectIdCollection()
                For Each context As ObjectContext In ocColl
                    Dim acs As AnnotationScale = TryCast(context, AnnotationScale)
                    If Not acs Is Nothing Then
                        oidColl.Add(New ObjectId(context.UniqueIdentifier))
                    End If
                Next
                'Purge
                db.Purge(oidColl)

                Using tr As Transaction = db.TransactionManager.StartTransaction()
                    ' count starts at the number of purgeable scales and drops by one for each
                    ' scale that cannot be opened or erased. For example, 5 purgeable scales with
                    ' 1 failure print "4 annotation scales removed", and a count of exactly 1
                    ' drops the plural "s".
                    Dim count As Integer = oidColl.Count
                    For Each oid As ObjectId In oidColl
                        Try
                            Dim obj As DBObject = tr.GetObject(oid, OpenMode.ForWrite)
                            obj.Erase()
                        Catch
                            count -= 1
                        End Try
                    Next
                    tr.Commit()

                    ed.WriteMessage(vbLf & "{0} annotation scale{1} removed.", count, If(count = 1, "", "s"))
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds an AnnotationScale from each Scale entry of the chosen list and adds it only when no
    ''' scale of that name exists, so existing scales with the same name keep their units. A
    ''' discipline containing both "structure" and "roadway" adds both lists, structures first. VB
    ''' converts the text units to numbers on assignment. Any failure, such as scales being Nothing
    ''' or a non-numeric unit, ends the routine and writes the exception text; scales added before
    ''' the failure stay.
    ''' </summary>
    Public Shared Sub addScale(ByVal scales As PELTELINScales, discipline As String)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        Dim i As Integer
        Dim scaleCount As New List(Of AnnotationScale)
        Try
            Dim ocMan As ObjectContextManager = db.ObjectContextManager
            If Not ocMan Is Nothing Then
                Dim ocColl As ObjectContextCollection = ocMan.GetContextCollection("ACDB_ANNOTATIONSCALES")
                If Not ocColl Is Nothing Then
                    If discipline.ToLower.Contains("structure") Then
                        With scales.strScales
                            For i = 0 To .scl.Length - 1
                                Dim acs As New AnnotationScale
                                acs.Name = .scl(i).Scalename
                                acs.PaperUnits = .scl(i).PaperUnits
                                acs.DrawingUnits = .scl(i).DrawingUnits
                                If ocColl.HasContext(acs.Name) = False Then
                                    ocColl.AddContext(acs)
                                    scaleCount.Add(acs)
                                End If
                            Next i
                        End With
                    End If
                    If discipline.ToLower.Contains("roadway") Then
                        With scales.rdwyScales
                            For i = 0 To .scl.Length - 1
                                Dim acs As New AnnotationScale
                                acs.Name = .scl(i).Scalename
                                acs.PaperUnits = .scl(i).PaperUnits
                                acs.DrawingUnits = .scl(i).DrawingUnits
                                If ocColl.HasContext(acs.Name) = False Then
                                    ocColl.AddContext(acs)
                                    scaleCount.Add(acs)
                                End If
                            Next i
                        End With
                    End If
                End If
                ' Counts only scales added in this call. The message is written even when the
                ' collection lookup returns Nothing, showing 0.
                ed.WriteMessage(vbLf & " {0} annotation scales added", scaleCount.Count)
            End If
        Catch ex As System.Exception
            ed.WriteMessage("Error in addScale routine: " & vbLf & ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Uses the first LISP argument as the filter name and ignores the rest. With no argument, or a
    ''' name that LayerFilterExists does not find, nothing is sent. The command goes through the COM
    ''' object of the running AutoCAD with the name quoted. Only AutoCAD runtime exceptions are
    ''' caught here, so other errors propagate.
    ''' </summary>
    <LispFunction("LayerFilter")>
    Public Sub LayerFilter(rb As ResultBuffer)
        Try
            If rb IsNot Nothing Then
                Dim args As TypedValue() = rb.AsArray()
                If args.Length > 0 Then
                    If LayerFilterExists(args(0).Value) Then
                        Dim layerFilterStr As String = "_-layer _filter set """ & args(0).Value & """" & vbCrLf
                        GetObject(Nothing, "Autocad.Application").ActiveDocument.SendCommand(layerFilterStr)
                    End If
                End If
            End If
        Catch ex As Autodesk.AutoCAD.Runtime.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Compares case-insensitively, but only against filters exactly two levels below the root, the
    ''' children of each top-level filter. A top-level filter itself, or one nested deeper, is never
    ''' matched.
    ''' </summary>
    Public Function LayerFilterExists(filterName As String) As Boolean
        Dim result As Boolean = False
        Dim layerFilters As New List(Of String)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim tree As Autodesk.AutoCAD.LayerManager.LayerFilterTree = db.LayerFilters
        Dim filters As Autodesk.AutoCAD.LayerManager.LayerFilterCollection = tree.Root.NestedFilters
        For Each fi As Autodesk.AutoCAD.LayerManager.LayerFilter In filters
            For Each fii As Autodesk.AutoCAD.LayerManager.LayerFilter In fi.NestedFilters
                layerFilters.Add(fii.Name.ToLower)
            Next
        Next
        If layerFilters.Contains(filterName.ToLower) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Lists each readable public property of a picked entity. The transaction is only read from
    ''' and is disposed without Commit.
    ''' </summary>
    <CommandMethod("SuperListAcad")>
    Public Sub SuperList()
        Dim acadApp As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim propertiesList As New List(Of String)
        Using acadApp.LockDocument()
            Using acadTrans As Transaction = acadApp.Database.TransactionManager.StartTransaction()
                Dim res As PromptEntityResult = acadApp.Editor.GetEntity("Pick an entity")
                If res.Status = PromptStatus.OK Then
                    Dim ent As Entity = acadTrans.GetObject(res.ObjectId, OpenMode.ForRead)
                    Dim props As String = String.Format("Properties of the {0} with handle {1}:" + vbLf, ent.GetType().Name, ent.Handle)
                    props += vbCrLf
                    Dim propInfo() As System.Reflection.PropertyInfo = ent.GetType().GetProperties
                    For Each propI As System.Reflection.PropertyInfo In propInfo
                        Dim propVal As Object = Nothing
                        Try
                            propVal = propI.GetValue(ent, Nothing)
                        Catch ex As System.Exception
                            ' A property that does not apply to this entity makes reflection throw
                            ' with an AutoCAD NotApplicable exception inside; that property is
                            ' skipped. Any other failure propagates and ends the command.
                            If (Not ex.InnerException Is Nothing) AndAlso (TypeOf ex.InnerException Is Autodesk.AutoCAD.Runtime.Exception) _
                           AndAlso (CType(ex.InnerException, Autodesk.AutoCAD.Runtime.Exception)).ErrorStatus = Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable Then
                                Continue For
                            Else
                                Throw
                            End If
                        End Try
                        ' Each line reads "Name: value: DXF name", and the DXF name is the same on
                        ' every line.
                        Dim s As String = String.Format("{0}: {1}: {2}" + vbLf, propI.Name, propVal, ent.GetRXClass.DxfName)
                        propertiesList.Add(s)
                    Next
                    Dim frm As New frmSuperList
                    Dim str As String = ""
                    ' Each line starts with the property name, so sorting orders the lines
                    ' alphabetically by name under the type-and-handle header.
                    propertiesList.Sort()
                    For Each s2 As String In propertiesList
                        str += s2 + vbCrLf
                    Next
                    props += str
                    frm.txtProperties.Text = props
                    ' Show is modeless, so the form stays open after the transaction and document
                    ' lock end; it holds only text.
                    frm.Show()
                End If
            End Using
        End Using
    End Sub
End Class

End Namespace
