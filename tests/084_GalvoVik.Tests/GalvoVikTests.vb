Imports System.IO
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.LayerManager
Imports Microsoft.Win32
Imports Xunit
Imports CoreApp = Autodesk.AutoCAD.ApplicationServices.Core.Application

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One acad session for the class: the plug-in is loaded once (its Initialize subscribes to the host's static events,
''' as the host loads it once).
''' </summary>
Public Class AcadFixture
    Implements IDisposable

    ''' <summary>
    ''' Collects everything the session prints across all tests; Run returns only the slice written
    ''' after a remembered length.
    ''' </summary>
    Public ReadOnly Output As New StringWriter()
    Public ReadOnly Session As AcadSession
    ''' <summary>
    ''' Shared, so the test class can open the same profile keys the fixture seeded.
    ''' </summary>
    Public ReadOnly Shared RegistryRoot As String = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey

    Public Sub New()
        ' The host profile's keys exist before the plug-in loads (Initialize writes only into existing keys).
        Registry.CurrentUser.CreateSubKey(RegistryRoot & "\Profiles\PELTELIN2025c3d\Dialogs\XAttachDialog").SetValue("PathType", 1, RegistryValueKind.DWord)
        Registry.CurrentUser.CreateSubKey(RegistryRoot & "\ISM").SetValue("ImagePathType", 1, RegistryValueKind.DWord)
        Session = New AcadSession(Function() Nothing, Output)
        ' A drawing is opened before the plug-in is loaded.
        Session.Execute("NEW")
        Session.Execute("NETLOAD " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalvoVik.dll"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Deleting the product root removes both seeded keys and anything else written beneath it.
        Registry.CurrentUser.DeleteSubKeyTree(RegistryRoot)
    End Sub
End Class

''' <summary>GalvoVik's start-up settings and commands typed into acad.exe's dispatch.</summary>
Public Class GalvoVikTests
    Implements IClassFixture(Of AcadFixture), IDisposable

    ''' <summary>
    ''' The single fixture for the class; every test shares its session and output writer.
    ''' </summary>
    Private ReadOnly fx As AcadFixture
    ''' <summary>The file the plug-in reads: a literal backslash name in the folder above, or (MONO_IOMAP=all) the one beside the DLL.</summary>
    Private ReadOnly scalesFile As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c) & "\PELTELINScales.xml"
    ''' <summary>
    ''' The copy source; tests copy it to scalesFile when they need the file present.
    ''' </summary>
    Private ReadOnly scalesData As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "PELTELINScales.xml")

    Public Sub New(fixture As AcadFixture)
        fx = fixture
        ' Each test starts on a fresh drawing in the shared session, so scales and layers from
        ' earlier tests sit in other drawings.
        fx.Session.Execute("NEW")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList takes a snapshot first, because closing a form changes OpenForms while it is
        ' enumerated.
        For Each form As Form In Application.OpenForms.Cast(Of Form)().ToList()
            form.Close()
        Next
        ' The copied scales file is removed so the missing-file test and others begin without it.
        If File.Exists(scalesFile) Then File.Delete(scalesFile)
        ' Clears the tab added by the workspace test, which would otherwise stop the ribbon
        ' command in later tests.
        Autodesk.Windows.ComponentManager.Ribbon.Tabs.Clear()
    End Sub

    Private ReadOnly Property Db As Database
        Get
            ' Re-read on every use, because each NEW changes the active document.
            Return fx.Session.ActiveDocument.Database
        End Get
    End Property

    Private Function Run(line As String) As String
        ' If 120 characters were printed before, Substring(120) returns only what this command
        ' printed.
        Dim before As Integer = fx.Output.ToString().Length
        fx.Session.Execute(line)
        Return fx.Output.ToString().Substring(before)
    End Function

    Private Function ScaleNames() As String()
        ' Names in collection order; the asserts compare ordered arrays.
        Return Db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES").Select(Function(c) c.Name).ToArray()
    End Function

    <Fact>
    Public Sub Initialize_WritesRelativePathsIntoTheProfileKeys_AndANewDrawingGetsTheSettings()
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(AcadFixture.RegistryRoot & "\Profiles\PELTELIN2025c3d\Dialogs\XAttachDialog")
            Assert.Equal(0, key.GetValue("PathType"))
        End Using
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(AcadFixture.RegistryRoot & "\ISM")
            Assert.Equal(0, key.GetValue("ImagePathType"))
        End Using
        ' PELLIPSE is set to 1 before NEW, so reading 0 afterwards shows the new drawing received
        ' the settings.
        CoreApp.SetSystemVariable("PELLIPSE", 1)
        Run("NEW")
        Assert.Equal(1, CoreApp.GetSystemVariable("BINDTYPE"))
        Assert.Equal(0, CoreApp.GetSystemVariable("PELLIPSE"))
        Assert.Equal(1, CoreApp.GetSystemVariable("LTGAPSELECTION"))
        Assert.Equal(1, CoreApp.GetSystemVariable("SYSMON"))
    End Sub

    <Fact>
    Public Sub LayerSyncStopAndStart_TurnTheByLayerResetOnAChangedCurrentLayerOffAndOn()
        CoreApp.SetSystemVariable("CELTYPE", "DASHED")
        Run("LAYER Make Walls")
        Assert.Equal("ByLayer", CoreApp.GetSystemVariable("CELTYPE"))
        Assert.Equal("ByLayer", CoreApp.GetSystemVariable("CECOLOR"))
        ' Lineweight is a Short, so the expected -1 (ByLayer) must be a Short for Equal to match.
        Assert.Equal(CShort(-1), CoreApp.GetSystemVariable("CELWEIGHT"))

        Run("LayerSyncStop")
        ' Set after the stop, so the following layer change must leave DASHED in place.
        CoreApp.SetSystemVariable("CELTYPE", "DASHED")
        Run("LAYER Make Roads")
        Assert.Equal("DASHED", CoreApp.GetSystemVariable("CELTYPE"))

        Run("LayerSyncStart")
        Run("LAYER Make Curbs")
        Assert.Equal("ByLayer", CoreApp.GetSystemVariable("CELTYPE"))
    End Sub

    <Fact>
    Public Sub WorkspaceChange_SendsTheRibbonCommandOnlyWhenThePeltelinTabIsMissing()
        CoreApp.SetSystemVariable("WSCURRENT", "Civil 3D")
        ' An empty line is run so the output printed during it can be checked for the ribbon
        ' command.
        Assert.Contains("Command: fdotribbon", Run(""))

        ' With a tab titled Peltelin present, the next workspace change must send nothing.
        Autodesk.Windows.ComponentManager.Ribbon.Tabs.Add(New Autodesk.Windows.RibbonTab With {.Title = "Peltelin"})
        CoreApp.SetSystemVariable("WSCURRENT", "Drafting")
        Assert.DoesNotContain("fdotribbon", Run(""))
    End Sub

    <Fact>
    Public Sub PELTELINAcadStartupVersion_WritesTheVersion()
        Assert.Contains("PELTELINAcadStartup Version: " & GetType(GalvoVik.PELTELINAcadStartup.PELTELINAcadStartup).Assembly.GetName().Version.ToString(), Run("PELTELINAcadStartupVersion"))
    End Sub

    <Fact>
    Public Sub SaveTheVars_TurnsOnQaFlagsAndLogsTheVariables()
        Dim text As String
        ' The driver records message boxes shown while it is in scope; the expected text must
        ' match exactly.
        Using driver As New ModalDriver()
            text = Run("saveTheVars")
            Assert.Equal({"Varibles saved in " & CStr(CoreApp.GetSystemVariable("LOGFILENAME"))}, driver.Messages.ToArray())
        End Using
        Assert.Equal(2, CoreApp.GetSystemVariable("QAFLAGS"))
        Dim logOn As Integer = text.IndexOf("Command: _.LOGFILEON")
        ' logOn > 0 also fails when LOGFILEON is missing, since IndexOf returns -1; the three
        ' markers must appear in order.
        Assert.True(logOn > 0 AndAlso logOn < text.IndexOf("_setvar") AndAlso text.IndexOf("_setvar") < text.IndexOf("Command: _.LOGFILEOFF"))
    End Sub

    <Fact>
    Public Sub ResetRoadwayScales_PurgesUnusedScalesAndAddsTheRoadwayScales()
        ' True overwrites a copy left by an earlier test.
        File.Copy(scalesData, scalesFile, True)
        Dim scales = Db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
        scales.AddContext(New AnnotationScale With {.Name = "1:1"})
        ' 1:7 is unused and is expected to be purged, while 1:1 stays at the head of the list.
        scales.AddContext(New AnnotationScale With {.Name = "1:7", .PaperUnits = 1, .DrawingUnits = 7})

        Run("ResetRoadwayScales")

        Assert.Equal({"1:1", "1"" = 10'", "1"" = 20'", "1"" = 40'", "1"" = 50'", "1"" = 100'"}, ScaleNames())
        ' The 1" = 40' scale has 40 drawing units.
        Assert.Equal(40.0, CType(scales.GetContext("1"" = 40'"), AnnotationScale).DrawingUnits)
    End Sub

    <Fact>
    Public Sub ResetStructuresScales_AddsOnlyTheStructuresScales()
        File.Copy(scalesData, scalesFile, True)
        Run("ResetStructuresScales")
        ' The fresh drawing ends with exactly the three structures scales and no roadway ones.
        Assert.Equal({"1/8"" = 1'-0""", "1/4"" = 1'-0""", "1/2"" = 1'-0"""}, ScaleNames())
    End Sub

    <Fact>
    Public Sub ResetScales_WithoutTheScalesFile_SaysSoAndChangesNothing()
        If File.Exists(scalesFile) Then File.Delete(scalesFile)
        ' This unused scale surviving shows nothing was purged when the file is absent.
        Db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES").AddContext(New AnnotationScale With {.Name = "1:7"})
        Using driver As New ModalDriver()
            Run("ResetRoadwayScales")
            Assert.Contains(driver.Messages, Function(m) m.Contains("PELTELINScales.xml file not found"))
        End Using
        Assert.Equal({"1:7"}, ScaleNames())
    End Sub

    ''' <summary>acad.exe itself, as the README starts it: the scales file is the one beside the DLL.</summary>
    <Fact>
    Public Sub ResetRoadwayScales_InTheHostProgram_ReadsTheScalesFileBesideTheDll()
        File.Copy(scalesData, scalesFile, True)
        ' Runs the host program separately, feeding the command and QUIT as its input; the five
        ' added match the five roadway scales above.
        Dim output = HostProgram.Run("acad", "ResetRoadwayScales" & vbLf & "QUIT" & vbLf, Nothing, "NEW", "NETLOAD " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalvoVik.dll"))
        Assert.Contains("5 annotation scales added", output)
    End Sub

    <Fact>
    Public Sub PurgeScales_RemovesAllButTheCurrentScale()
        Dim scales = Db.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES")
        For Each name As String In {"1:1", "1:20", "1:40"}
            scales.AddContext(New AnnotationScale With {.Name = name})
        Next
        ' 1:20 is current, so of the three scales only 1:1 and 1:40 are removed.
        Db.SetHeaderValue("CANNOSCALE", "1:20")

        Assert.Contains("2 annotation scales removed.", Run("PurgeScales"))
        Assert.Equal({"1:20"}, ScaleNames())
    End Sub

    <Fact>
    Public Sub LayerFilter_AppliesOnlyAFilterNestedOneLevelDown()
        Dim standards As New LayerGroup With {.Name = "Standards"}
        standards.NestedFilters.Add(New LayerGroup With {.Name = "Roadway"})
        Db.LayerFilters.Root.NestedFilters.Add(standards)

        ' Standards sits directly under the root rather than one level down, so no filter is
        ' applied and no error is recorded.
        Run("(LayerFilter ""Standards"")")
        Assert.Null(fx.Session.LastError)
        ' A found filter is applied through the running host's COM object, which GetObject can't reach here.
        Run("(LayerFilter ""roadway"")")
        ' The lowercase name still reaches Roadway, so the lookup ignores case.
        Assert.NotNull(fx.Session.LastError)
    End Sub

    <Fact>
    Public Sub SuperListAcad_ListsThePickedEntitysPropertiesInTheForm()
        Dim lineId As ObjectId
        Using tr As Transaction = Db.TransactionManager.StartTransaction()
            Dim ms = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(Db), OpenMode.ForWrite), BlockTableRecord)
            ' A 3-4-5 line on layer 0; its handle is passed to the command below.
            lineId = ms.AppendEntity(New Line(New Point3d(0, 0, 0), New Point3d(3, 4, 0)) With {.Layer = "0"})
            tr.Commit()
        End Using

        Run("SuperListAcad " & lineId.Handle.ToString())

        ' Single fails unless the command opened exactly one list form.
        Dim form = Application.OpenForms.OfType(Of GalvoVik.frmSuperList)().Single()
        Dim text As String = form.Controls.Find("txtProperties", True).Single().Text
        Assert.StartsWith("Properties of the Line with handle " & lineId.Handle.ToString(), text)
        Assert.Contains("Layer: 0: LINE", text)
        ' EndPoint must be listed before Layer in the text.
        Assert.True(text.IndexOf("EndPoint:") < text.IndexOf("Layer:"))
    End Sub
End Class
