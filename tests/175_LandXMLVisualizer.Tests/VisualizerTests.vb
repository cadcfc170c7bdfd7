Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports LandXMLVisualizer
Imports Xunit

''' <summary>
''' The viewer's jobs through formMain and its handlers. The program writes its log and pen styles
''' under the user's local application data, so the tests give it a temp HOME first.
''' </summary>
Public Class VisualizerTests
    Implements IDisposable

    ''' <summary>
    ''' This shared field is set when the class is first used, so the temp home exists before any
    ''' formMain starts logging.
    ''' </summary>
    Private Shared ReadOnly Home As String = MakeHome()
    Private Shared ReadOnly Asm As Assembly = GetType(formMain).Assembly
    Private ReadOnly frm As formMain
    Private ReadOnly site As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.xml")

    Private Shared Function MakeHome() As String
        Dim h As String = Path.Combine(Path.GetTempPath(), "lxv175_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(h)
        ' Both variables point into h, so the program's local application data folder falls under
        ' the temp home, as the first test checks.
        Environment.SetEnvironmentVariable("HOME", h)
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(h, ".local", "share"))
        ' The folder is deleted when the domain unloads, and any failure there is ignored.
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                             Try
                                                                 Directory.Delete(h, True)
                                                             Catch
                                                             End Try
                                                         End Sub
        Return h
    End Function

    Public Sub New()
        ' The home must be in place before the form is built, because the form writes its log on
        ' start.
        Assert.NotNull(Home)
        frm = New formMain()
        ' Showing the form and pumping events lets its load handlers run before a test touches it.
        frm.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A timer still waiting for a dialog that never opened is stopped, so it cannot fire after
        ' the test.
        For Each t As Timer In dialogTimers
            t.Stop()
        Next
        If Not frm.IsDisposed Then frm.Close()
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Reads a shared field of one of the program's modules, public or not.
    ''' </summary>
    Private Shared Function ModuleMember(moduleName As String, name As String) As Object
        Dim t As Type = Asm.GetType("LandXMLVisualizer." & moduleName)
        Dim f As FieldInfo = t.GetField(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
        Return f.GetValue(Nothing)
    End Function

    Private Shared Sub CallModule(moduleName As String, name As String, ParamArray args As Object())
        Asm.GetType("LandXMLVisualizer." & moduleName).GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Sub

    ''' <summary>
    ''' A property of that name is tried first, then a field. If neither exists, GetField returns
    ''' Nothing and the call throws.
    ''' </summary>
    Private Shared Function Member(Of T)(target As Object, name As String) As T
        Dim ty As Type = target.GetType()
        Const flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        Dim p As PropertyInfo = ty.GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(target), T)
        Return CType(ty.GetField(name, flags).GetValue(target), T)
    End Function

    ''' <summary>
    ''' Calls a non-public event handler with the target as its own sender and empty arguments by
    ''' default.
    ''' </summary>
    Private Shared Sub Handler(target As Object, name As String, Optional e As EventArgs = Nothing)
        target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {target, If(e, EventArgs.Empty)})
    End Sub

    ''' <summary>
    ''' Yields controls depth first, each parent before its children.
    ''' </summary>
    Private Shared Iterator Function AllControls(c As Control) As IEnumerable(Of Control)
        For Each x As Control In c.Controls
            Yield x
            For Each y As Control In AllControls(x)
                Yield y
            Next
        Next
    End Function

    ''' <summary>
    ''' Handles the next modal form the program opens: act runs on it (and closes it when it
    ''' returns True), so no dialog waits for a click.
    ''' </summary>
    Private ReadOnly dialogTimers As New List(Of Timer)

    ''' <summary>
    ''' A WinForms timer still ticks while ShowDialog runs its own message loop, so this must be set
    ''' up before the handler that opens the dialog. Every 200 ms it looks for modal forms other
    ''' than the main form. The first one found is given to act, and any later one is closed at
    ''' once. Once the first is gone, the timer stops.
    ''' </summary>
    Private Sub OnNextDialog(act As Func(Of Form, Boolean))
        Dim t As New Timer With {.Interval = 200}
        Dim handled As New List(Of Form)
        dialogTimers.Add(t)
        AddHandler t.Tick, Sub()
                               Dim open As Form() = Application.OpenForms.Cast(Of Form).ToArray()
                               ' Done once the dialog is gone; until then a further dialog (an
                               ' error message it raised) is closed, so none waits for a click.
                               If handled.Count > 0 AndAlso Not open.Contains(handled(0)) Then
                                   t.Stop()
                                   Exit Sub
                               End If
                               For Each f As Form In open
                                   If f Is frm OrElse Not f.Modal OrElse handled.Contains(f) Then Continue For
                                   handled.Add(f)
                                   If handled.Count > 1 OrElse act(f) Then f.Close()
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' The file dialog is a form with an Open button, found by its text with the &amp; mnemonic
    ''' stripped. Its click is raised through the protected OnClick. False is returned because the
    ''' click itself closes the dialog.
    ''' </summary>
    Private Shared Function AcceptFile(f As Form) As Boolean
        Dim controls As Control() = AllControls(f).ToArray()
        Dim accept As Button = controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = "Open")
        GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(accept, New Object() {EventArgs.Empty})
        Return False
    End Function

    Private Shared Function StyleManager() As DisplayStyleManager
        Return CType(ModuleMember("moduleStyles", "StyleManager"), DisplayStyleManager)
    End Function

    Private ReadOnly Property LogText As String
        Get
            ' The log's path comes from the program's own module, so the whole file is read fresh
            ' on each call.
            Return File.ReadAllText(CStr(ModuleMember("moduleMain", "LogFileName")))
        End Get
    End Property

    Private Function Plan() As GraphicsPlane
        Return Member(Of GraphicsPlane)(frm, "GraphicsPlanePlanView")
    End Function

    Private Function FindNode(nodes As TreeNodeCollection, text As String) As TreeNode
        For Each n As TreeNode In nodes
            If n.Text = text Then Return n
            Dim found As TreeNode = FindNode(n.Nodes, text)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    Private Function Window(plane As GraphicsPlane) As Double()
        ' The four values are the origin and extents of the view. Tests treat the extents as the
        ' far corner, so the width is w(2) − w(0).
        Return New Double() {Member(Of Double)(plane, "originX"), Member(Of Double)(plane, "originY"), Member(Of Double)(plane, "extentsX"), Member(Of Double)(plane, "extentsY")}
    End Function

    ''' <summary>
    ''' Points T1 to T3 span easting 2000 to 2050 and northing 5000 to 5400, taller than the view; the
    ''' Walls feature has two chains over them.
    ''' </summary>
    Private Function TallFile() As String
        Dim p As String = Path.Combine(Home, "tall.xml")
        File.WriteAllText(p, "<LandXML xmlns=""http://www.landxml.org/schema/LandXML-1.2""><CgPoints name=""Tall"">" &
            "<CgPoint name=""T1"" pointGeometry=""point"">5000.0 2000.0 100.0</CgPoint>" &
            "<CgPoint name=""T2"" pointGeometry=""point"">5400.0 2050.0 100.0</CgPoint>" &
            "<CgPoint name=""T3"" pointGeometry=""point"">5200.0 2000.0 100.0</CgPoint></CgPoints>" &
            "<PlanFeatures><PlanFeature name=""Walls""><CoordGeom><Chain name=""A"">T1 T3</Chain><Chain name=""B"">T3 T2</Chain>" &
            "</CoordGeom></PlanFeature></PlanFeatures></LandXML>")
        Return p
    End Function

    Private Function SelectPlanNode(text As String) As TreeNode
        Dim tree As TreeView = Member(Of TreeView)(frm, "TreeViewPlan")
        tree.SelectedNode = FindNode(tree.Nodes, text)
        ' The menu handlers act on the form's current tree, which selecting a node does not set,
        ' so it is set here by reflection.
        frm.GetType().GetField("CurrentTreeview", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, tree)
        Return tree.SelectedNode
    End Function

    ''' <summary>
    ''' The Tag's key is trimmed and its last space-separated word is the object index.
    ''' </summary>
    Private Shared Function LastIndex(node As TreeNode) As Integer
        Return CInt(CStr(CType(node.Tag, DictionaryEntry).Key).Trim().Split(" "c).Last())
    End Function

    <Fact>
    Public Sub Start_LogsUnderTheUsersAppDataAndDefinesEveryPenStyle()
        Dim logfile As String = CStr(ModuleMember("moduleMain", "LogFileName"))
        ' The program's path may hold backslashes, which are turned to slashes before it is
        ' resolved and compared.
        Assert.StartsWith(Home, Path.GetFullPath(logfile.Replace("\", "/")))
        Assert.Contains("Started at", LogText)
        Assert.DoesNotContain("not defined in PenStyleConfig.xml", LogText)
        Dim ds As DisplayStyle = Nothing
        ' GetDisplayStyle reports through its result whether the name is defined, and fills ds by
        ' reference.
        Assert.True(StyleManager().GetDisplayStyle(ds, "CgPoint"))
    End Sub

    <Fact>
    Public Sub FileOpen_LoadsTheChosenFileAndTitlesTheWindow()
        ' The dialog opens on the file, as when it was chosen before, and Open takes it.
        Member(Of OpenFileDialog)(frm, "OpenFileDialogLandXMLFile").FileName = site
        ' The watch must start first, because the handler blocks until the dialog closes.
        OnNextDialog(AddressOf AcceptFile)
        Handler(frm, "OpenToolStripMenuItem_Click")
        Assert.EndsWith(" - site.xml", frm.Text)
        Assert.Equal("Ready", Member(Of ToolStripStatusLabel)(frm, "ToolStripStatusLabel1").Text)
        Assert.NotNull(FindNode(Member(Of TreeView)(frm, "TreeViewPlan").Nodes, "CP1"))
        Assert.Contains("Loaded file " & site, LogText)
    End Sub

    <Fact>
    Public Sub HelpMenu_ReadmeAndAboutOpenAndClose()
        Dim seen As New List(Of Form)
        OnNextDialog(Function(f)
                         seen.Add(f)
                         Return True
                     End Function)
        Handler(frm, "ReadmeToolStripMenuItem_Click")
        Assert.IsType(Of formBrowser)(seen.Single())

        Dim version As String = Nothing
        OnNextDialog(Function(f)
                         seen.Add(f)
                         ' The label is read inside act, before True closes the box.
                         version = Member(Of Label)(f, "LabelVersion").Text
                         Return True
                     End Function)
        Handler(frm, "AboutToolStripMenuItem_Click")
        Assert.IsType(Of AboutBox)(seen.Last())
        Assert.StartsWith("Version ", version)
    End Sub

    <Fact>
    Public Sub Open_LoadsPlanAndProfileTreesAndViews()
        CallModule("moduleLoadXML", "LoadLandXMLFile", site)
        Dim tree As TreeView = Member(Of TreeView)(frm, "TreeViewPlan")
        Assert.Equal("LandXML", tree.Nodes(0).Text)
        Assert.NotNull(FindNode(tree.Nodes, "Ground"))
        Assert.NotNull(FindNode(tree.Nodes, "CP1"))
        Assert.NotNull(FindNode(tree.Nodes, "Main"))
        Assert.NotNull(FindNode(tree.Nodes, "PlanFeature - Fence"))
        Assert.True(Plan().ObjectCount() > 5)
        ' The first point's object lies at easting 2000, northing 5000.
        Dim cp1 As TreeNode = FindNode(tree.Nodes, "CP1")
        ' The node's Tag key is the index of its drawing object in the plan view.
        Dim r As CoordRange = Plan().getObjectRange(CInt(CType(cp1.Tag, DictionaryEntry).Key))
        Assert.Equal(2000.0, r.OriginX)
        Assert.Equal(5000.0, r.OriginY)
        Assert.True(Member(Of TreeView)(frm, "TreeViewProfiles").Nodes.Count > 0)
    End Sub

    <Fact>
    Public Sub Open_LoadsPipeNetworksAndSectionsFromTheirCoordinates()
        CallModule("moduleLoadXML", "LoadLandXMLFile", site)
        Dim tree As TreeView = Member(Of TreeView)(frm, "TreeViewPlan")
        ' Structure centres are read northing first: the plan shows easting as X.
        Assert.NotNull(FindNode(tree.Nodes, "Center - X:2100, Y:5000"))
        Dim p1 As TreeNode = FindNode(tree.Nodes, "P1")
        Dim pipe As CoordRange = Plan().getObjectRange(CInt(CType(p1.Tag, DictionaryEntry).Key))
        Assert.Equal(2000.0, pipe.OriginX)
        ' ExtentsX is the far easting, so the pipe runs from 2000 to 2100.
        Assert.Equal(2100.0, pipe.ExtentsX)

        ' Selecting a station draws its section: offsets -20 to 20, elevations 99 to 100.
        Dim sections As TreeView = Member(Of TreeView)(frm, "TreeViewSections")
        Dim sta As TreeNode = FindNode(sections.Nodes, "Sta. 50.0")
        ' Setting SelectedNode raises the tree's selection event, which draws the section.
        sections.SelectedNode = sta
        Dim view As GraphicsPlane = Member(Of GraphicsPlane)(frm, "GraphicsPlaneSectionView")
        ' The last cross-section object is the one just drawn.
        Dim section As DrawObject = view.CrossSectionObjects.Cast(Of DrawObject).Last()
        Dim r As CoordRange = section.ObjectRange()
        Assert.Equal(-20.0, r.OriginX)
        Assert.Equal(20.0, r.ExtentsX)
        Assert.Equal(99.0, r.OriginY)
        Assert.Equal(100.0, r.ExtentsY)
    End Sub

    <Fact>
    Public Sub Open_ShowsAnInletStructuresAttributesUnderFeatures()
        Dim inlets As String = Path.Combine(Home, "inlets.xml")
        ' The circular structure is swapped for an inlet with a description, which should appear
        ' under Features.
        File.WriteAllText(inlets, File.ReadAllText(site).Replace("<CircStruct diameter=""4.0"" />", "<InletStruct desc=""Curb inlet"" />"))
        CallModule("moduleLoadXML", "LoadLandXMLFile", inlets)
        Dim desc As TreeNode = FindNode(Member(Of TreeView)(frm, "TreeViewPlan").Nodes, "Desc: Curb inlet")
        Assert.NotNull(desc)
        Assert.Equal("Features", desc.Parent.Text)
    End Sub

    <Fact>
    Public Sub TreeCheck_UncheckingAGroupUnchecksItsEntries()
        CallModule("moduleLoadXML", "LoadLandXMLFile", site)
        Dim tree As TreeView = Member(Of TreeView)(frm, "TreeViewPlan")
        Dim group As TreeNode = FindNode(tree.Nodes, "CgPoints - Field")
        group.Checked = False
        ' The handler is called directly, with ByMouse as the action, as a user's click would
        ' raise it.
        Handler(frm, "TreeView_AfterCheck", New TreeViewEventArgs(group, TreeViewAction.ByMouse))
        Assert.All(group.Nodes.Cast(Of TreeNode), Sub(n) Assert.False(n.Checked))
        ' The root stays checked while another group is.
        Assert.True(tree.Nodes(0).Checked)
    End Sub

    <Fact>
    Public Sub TreeMenu_HideShowZoomToAndCenterOn()
        CallModule("moduleLoadXML", "LoadLandXMLFile", site)
        Dim tree As TreeView = Member(Of TreeView)(frm, "TreeViewPlan")
        Dim fence As TreeNode = FindNode(tree.Nodes, "PlanFeature - Fence")
        ' The fence's Tag key is a single integer once trimmed.
        Dim index As Integer = CInt(CStr(CType(fence.Tag, DictionaryEntry).Key).Trim())
        tree.SelectedNode = fence
        frm.GetType().GetField("CurrentTreeview", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, tree)

        ' Hide/Show toggles, so two calls return the object to shown.
        Handler(frm, "ToolStripMenuItemHideShow_Click")
        Assert.False(Plan().getDrawingObject(index).Show)
        Handler(frm, "ToolStripMenuItemHideShow_Click")
        Assert.True(Plan().getDrawingObject(index).Show)

        ' Zoom To frames the fence line (easting 2000 to 2200 at northing 5050).
        Handler(frm, "ZoomToToolStripMenuItem_Click")
        Dim w As Double() = Window(Plan())
        Assert.True(w(0) <= 2000 AndAlso w(2) >= 2200)
        ' The view's height stays under 400, so the zoom frames the line rather than the whole
        ' file.
        Assert.True(w(1) <= 5050 AndAlso w(3) >= 5050 AndAlso w(3) - w(1) < 400)

        ' Center On keeps the span and centres on the selected object.
        Dim cp3 As TreeNode = FindNode(tree.Nodes, "CP3")
        tree.SelectedNode = cp3
        Handler(frm, "CenterOnToolStripMenuItem_Click")
        w = Window(Plan())
        ' CP3 lies at easting 2200, northing 5000, so the view's centre must land there.
        Assert.Equal(2200.0, (w(0) + w(2)) / 2, 3)
        Assert.Equal(5000.0, (w(1) + w(3)) / 2, 3)
    End Sub

    <Fact>
    Public Sub TreeMenu_ZoomToOnAGroupFitsItsPoints()
        CallModule("moduleLoadXML", "LoadLandXMLFile", site)
        Dim tree As TreeView = Member(Of TreeView)(frm, "TreeViewPlan")
        tree.SelectedNode = FindNode(tree.Nodes, "CgPoints - Field")
        frm.GetType().GetField("CurrentTreeview", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, tree)
        Handler(frm, "ZoomToToolStripMenuItem_Click")
        ' CP1 to CP3 lie at easting 2000 to 2200, northing 5000 to 5100.
        Dim w As Double() = Window(Plan())
        ' The fit leaves less than 500 units of margin on each side of the 2000 to 2200 span.
        Assert.True(w(0) > 1500 AndAlso w(0) <= 2000 AndAlso w(2) >= 2200 AndAlso w(2) < 2700, String.Join(" ", w))
        Assert.True(w(1) > 4500 AndAlso w(1) <= 5000 AndAlso w(3) >= 5100 AndAlso w(3) < 5600, String.Join(" ", w))
    End Sub

    <Fact>
    Public Sub Measure_ShowsTheWorldDistanceFromTheClickToTheCursor()
        CallModule("moduleLoadXML", "LoadLandXMLFile", site)
        Dim plane As GraphicsPlane = Plan()
        ' translateX and translateY map world coordinates to pixels, and CInt rounds them to whole
        ' pixels.
        Dim x0 As Integer = CInt(plane.translateX(2000)), y0 As Integer = CInt(plane.translateY(5000))
        Dim x1 As Integer = CInt(plane.translateX(2200)), y1 As Integer = CInt(plane.translateY(5000))
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' A left press starts the measure and a move with no button reaches the second point. Both
        ' are called directly, as the events would call them.
        plane.GetType().GetMethod("GraphicsPlane_MouseDown", flags).Invoke(plane, New Object() {plane, New MouseEventArgs(MouseButtons.Left, 1, x0, y0, 0)})
        plane.GetType().GetMethod("GraphicsPlane_MouseMove", flags).Invoke(plane, New Object() {plane, New MouseEventArgs(MouseButtons.None, 0, x1, y1, 0)})
        ' CP1 to CP3 is 200 units; whole pixels leave a small rounding.
        Dim shown As Double = Double.Parse(Member(Of Label)(plane, "LabelDistance").Text, Globalization.CultureInfo.InvariantCulture)
        ' Rounding to pixels shifts the shown 200 slightly, so ±5 is accepted.
        Assert.InRange(shown, 195.0, 205.0)
    End Sub

    <Fact>
    Public Sub ViewToolbar_ZoomInHalvesAndPreviousGoesBack()
        CallModule("moduleLoadXML", "LoadLandXMLFile", site)
        Dim plane As GraphicsPlane = Plan()
        Dim before As Double() = Window(plane)
        ' Loading fits every shown object: CgPoints, surface, alignment and features span
        ' easting 2000 to 2200.
        Assert.True(before(0) <= 2000 AndAlso before(2) >= 2200)
        Dim zoomIn As ToolBarButton = Member(Of ToolBarButton)(plane, "toolBarZoomIn")
        ' The zoom-in button halves the view's width.
        plane.GetType().GetMethod("toolBar_ButtonClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(plane, New Object() {plane, New ToolBarButtonClickEventArgs(zoomIn)})
        Dim after As Double() = Window(plane)
        Assert.Equal((before(2) - before(0)) / 2, after(2) - after(0), 3)
        ' The mouse wheel backwards zooms out again by a quarter on each side.
        plane.GetType().GetMethod("GraphicsPlane_MouseWheel", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(plane, New Object() {plane, New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120)})
        Dim outw As Double() = Window(plane)
        Assert.Equal((after(2) - after(0)) * 1.5, outw(2) - outw(0), 3)
    End Sub

    <Fact>
    Public Sub Customize_ChangesAPenAndExitSavesIt()
        Dim styles As New fromPenStyles()
        styles.Show(frm)
        Application.DoEvents()
        Dim names As ComboBox = Member(Of ComboBox)(styles, "ComboBoxStyleName")
        names.SelectedItem = "CgPoint"
        ' Picking a colour changes the style in the manager at once, before the form closes.
        Member(Of ComboBox)(styles, "ComboBoxColor").SelectedItem = "Blue"
        Dim ds As DisplayStyle = Nothing
        Assert.True(StyleManager().GetDisplayStyle(ds, "CgPoint"))
        Assert.Equal("Blue", ds.StyleColor.Name)
        styles.Close()

        ' Exit writes the styles to disk and logs the close.
        Handler(frm, "ExitToolStripMenuItem_Click")
        ' The config file sits in the parent folder of the user's local application data path.
        Dim saved As String = Path.Combine(Path.GetDirectoryName(Application.LocalUserAppDataPath), "PenStyleConfig.xml")
        Assert.StartsWith(Home, saved)
        Dim xml As String = File.ReadAllText(saved)
        ' Each pen is written with its colour on its own line, indented four spaces.
        Assert.Contains("<Pen name=""CgPoint"">" & Environment.NewLine & "    <color>Blue</color>", xml)
        Assert.Contains("Closed at", LogText)
    End Sub

    <Fact>
    Public Sub Open_SkipsCommentsAmongSectionsAndLogsAFileItCannotRead()
        Dim commented As String = Path.Combine(Home, "commented.xml")
        ' One comment goes before the section and one inside it. Loading must step over both.
        File.WriteAllText(commented, File.ReadAllText(site).Replace("<CrossSect sta=""50.0"">", "<!-- sections --><CrossSect sta=""50.0""><!-- station -->"))
        CallModule("moduleLoadXML", "LoadLandXMLFile", commented)
        Assert.NotNull(FindNode(Member(Of TreeView)(frm, "TreeViewSections").Nodes, "Sta. 50.0"))
        Assert.NotNull(FindNode(Member(Of TreeView)(frm, "TreeViewPlan").Nodes, "PlanFeature - Fence"))

        Dim broken As String = Path.Combine(Home, "broken.xml")
        ' The truncated XML makes the loader fail. The exception is logged, not thrown, so the
        ' call returns and the assertion can run.
        File.WriteAllText(broken, "<LandXML><CgPoints>")
        CallModule("moduleLoadXML", "LoadLandXMLFile", broken)
        Assert.Contains("Exception in: LoadLandXMLFile", LogText)
    End Sub

    <Fact>
    Public Sub TreeMenu_HideShowOnAChainHidesThatChainOnly()
        CallModule("moduleLoadXML", "LoadLandXMLFile", TallFile())
        ' Chain A's index is read without selecting it; only B is selected and hidden.
        Dim a As Integer = LastIndex(FindNode(Member(Of TreeView)(frm, "TreeViewPlan").Nodes, "Chain - A"))
        Dim b As Integer = LastIndex(SelectPlanNode("Chain - B"))
        Handler(frm, "ToolStripMenuItemHideShow_Click")
        Assert.False(Plan().getDrawingObject(b).Show)
        Assert.True(Plan().getDrawingObject(a).Show)
    End Sub

    <Fact>
    Public Sub ViewToolbar_ZoomToATallGroupCentresItAndADynamicZoomClickKeepsTheView()
        CallModule("moduleLoadXML", "LoadLandXMLFile", TallFile())
        Dim plane As GraphicsPlane = Plan()
        SelectPlanNode("CgPoints - Tall")
        Handler(frm, "ZoomToToolStripMenuItem_Click")
        ' The height sets the scale; the points' middle lies in the middle of the view.
        Assert.InRange(plane.translateX(2025), plane.Width / 2 - 1, plane.Width / 2 + 1)
        Dim w As Double() = Window(plane)
        Assert.Equal(2025.0, (w(0) + w(2)) / 2, 3)

        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' In dynamic zoom mode, a press and release at the same spot with no drag must leave the
        ' view as it was.
        plane.GetType().GetMethod("toolBar_ButtonClick", flags).Invoke(plane, New Object() {plane, New ToolBarButtonClickEventArgs(Member(Of ToolBarButton)(plane, "toolBarZoomDynamic"))})
        Dim click As New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0)
        plane.GetType().GetMethod("GraphicsPlane_MouseDown", flags).Invoke(plane, New Object() {plane, click})
        plane.GetType().GetMethod("GraphicsPlane_MouseUp", flags).Invoke(plane, New Object() {plane, click})
        Assert.Equal(w, Window(plane))
    End Sub

    <Fact>
    Public Sub PenStyles_KeepAnArgbColourAndBlackThroughSaveLoadAndCustomize()
        ' The original styles are kept so Finally can put them back.
        Dim parcel As DisplayStyle = Nothing, monument As DisplayStyle = Nothing
        StyleManager().GetDisplayStyle(parcel, "Parcel")
        StyleManager().GetDisplayStyle(monument, "Monument")
        Dim saved As String = Path.Combine(Path.GetDirectoryName(Application.LocalUserAppDataPath), "PenStyleConfig.xml")
        Try
            ' Parcel gets a colour that has no name, given as ARGB with full alpha, so it must
            ' survive saving as a number.
            StyleManager().AddReplaceDisplayStyle(New DisplayStyle("Parcel", System.Drawing.Color.FromArgb(&HFF336699), 1))
            StyleManager().AddReplaceDisplayStyle(New DisplayStyle("Monument", System.Drawing.Color.Black, 1))
            CallModule("moduleStyles", "SavePenStyles")
            ' The styles are saved and loaded back, so the check reads what the file kept.
            CallModule("moduleStyles", "LoadPenStyles")
            Dim ds As DisplayStyle = Nothing
            Assert.True(StyleManager().GetDisplayStyle(ds, "Parcel"))
            Assert.Equal(&HFF336699, ds.StyleColor.ToArgb())

            ' Customize shows the black style as Black and keeps it so.
            Dim styles As New fromPenStyles()
            styles.Show(frm)
            Application.DoEvents()
            Member(Of ComboBox)(styles, "ComboBoxStyleName").SelectedItem = "Monument"
            ' Black is a named colour, so the combo shows it by name, and selecting Monument
            ' leaves the style Black.
            Assert.Equal("Black", Member(Of ComboBox)(styles, "ComboBoxColor").SelectedItem)
            Assert.True(StyleManager().GetDisplayStyle(ds, "Monument"))
            Assert.Equal("Black", ds.StyleColor.Name)
            styles.Close()
        Finally
            StyleManager().AddReplaceDisplayStyle(parcel)
            StyleManager().AddReplaceDisplayStyle(monument)
            CallModule("moduleStyles", "SavePenStyles")
            ' The restored styles are saved and then the file is deleted, so no config file
            ' written by this test is left in the temp home.
            File.Delete(saved)
        End Try
    End Sub

End Class
