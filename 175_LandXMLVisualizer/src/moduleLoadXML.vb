Option Compare Text

Imports System.Xml

Imports LandXMLVisualizer.moduleElevationUtils
Imports LandXMLVisualizer.Styles

Module moduleLoadXML


    ''' <summary>
    ''' Namespace URI taken from the root element when it is LandXML 1.0, 1.1 or 1.2, and empty
    ''' otherwise. SetNamespace rebinds "lx" to this value before every top-level group.
    ''' </summary>
    Private defaultNamespace As String = ""
    ''' <summary>
    ''' URI that "lx" is bound to at the moment. ResetNamespace removes the binding for this URI
    ''' before it restores the default.
    ''' </summary>
    Private currentNamespace As String = ""

    ''' <summary>
    ''' Last point parsed by LoadCrossSection. LoadCrossSections resets it to Nothing for each
    ''' station, so a one-pair point list can connect only to points of the same station.
    ''' </summary>
    Private LastPoint As DrawPoint = Nothing

    ''' <summary>
    ''' Number from 1 to 7 appended to "ProfAlign" to form profile line style names.
    ''' LoadAllAlignments sets it to 1, and every LoadProfileAlign call moves it on by one.
    ''' </summary>
    Private iColorIndex As Integer = 1
    ''' <summary>
    ''' One entry per alignment: Key is the alignment name and Value is the list of profile entries
    ''' that LoadProfiles fills. LoadAllLandXML recreates the list on every load.
    ''' </summary>
    Public Alignments As List(Of DictionaryEntry)

#Region "Load XML File"

    ''' <summary>
    ''' Entry point for opening a file. Parse and load failures are handled in an inner Try, so the
    ''' views are always refit and redrawn with whatever was loaded. The outer Try reports any other
    ''' failure on the status bar and in the log.
    ''' </summary>
    Public Sub LoadLandXMLFile(ByVal sfilename As String)
        Try
            ' Clear all graphics planes before loading the files
            frmMain.GraphicsPlanePlanView.ClearData()
            frmMain.GraphicsPlaneSectionView.ClearData()
            frmMain.GraphicsPlaneProfileView.ClearData()

            ' Create xml doc and namespace manager
            xDoc = New XmlDocument()
            ' With no resolver, Load does not fetch external DTDs or entities that the document
            ' refers to.
            xDoc.XmlResolver = Nothing

            ' Load file contents 
            Dim srFile As New System.IO.FileStream(sfilename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.None, 9024, False)
            ' A load or parse failure ends this inner block and is logged and shown on the status
            ' bar. The stream is still closed, and the views are still reset with whatever was loaded.
            Try
                ' The stream was opened with FileShare.None, so no other process can open the file
                ' until the Close call further down.
                xDoc.Load(srFile)
                ' Merges adjacent text nodes, so each coordinate list's InnerText comes from one
                ' text node.
                xDoc.Normalize()


                ' get document root element
                Dim root As XmlElement = xDoc.DocumentElement()

                ' Create Namespace manager to use in XPath queries
                nsmgr = New XmlNamespaceManager(xDoc.NameTable)


                ' Every XPath query in this module uses the "lx" prefix, so the URI bound here
                ' decides which elements those queries can match. Only the three LandXML versions
                ' get a non-empty URI.
                If xDoc.DocumentElement.NamespaceURI = "http://www.landxml.org/schema/LandXML-1.1" Then

                    nsmgr.AddNamespace("lx", "http://www.landxml.org/schema/LandXML-1.1")
                    defaultNamespace = "http://www.landxml.org/schema/LandXML-1.1"
                ElseIf xDoc.DocumentElement.NamespaceURI = "http://www.landxml.org/schema/LandXML-1.2" Then

                    nsmgr.AddNamespace("lx", "http://www.landxml.org/schema/LandXML-1.2")
                    defaultNamespace = "http://www.landxml.org/schema/LandXML-1.2"
                ElseIf xDoc.DocumentElement.NamespaceURI = "http://www.landxml.org/schema/LandXML-1.0" Then

                    nsmgr.AddNamespace("lx", "http://www.landxml.org/schema/LandXML-1.0")
                    defaultNamespace = "http://www.landxml.org/schema/LandXML-1.0"
                Else
                    ' A root in any other namespace leaves the default empty, and SetNamespace
                    ' later binds "lx" to that empty value.
                    defaultNamespace = ""
                    nsmgr.AddNamespace("lx", "")
                End If

                ' Starts equal to the default, so the first ResetNamespace has a binding to
                ' remove.
                currentNamespace = defaultNamespace

                ' Load all data from the xml array
                LoadAllLandXML(root)
            Catch ex As Exception
                ' GetCurrentMethod reports LoadLandXMLFile here, because the failure is caught in
                ' this method rather than in the loader that raised it.
                frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message
                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
            End Try
            ' The inner Catch handles parse failures, so this line runs after them too and the
            ' file lock is released.
            srFile.Close()


            ' The views are refit after loading, so their coordinate ranges cover the drawing
            ' objects just added. Profile and section views also get ResetScales, which the plan
            ' view does not.
            frmMain.GraphicsPlanePlanView.ZoomMargin = 10.0
            frmMain.GraphicsPlanePlanView.InitializeCoordinates()


            frmMain.GraphicsPlaneProfileView.ZoomMargin = 10.0
            frmMain.GraphicsPlaneProfileView.InitializeCoordinates()
            frmMain.GraphicsPlaneProfileView.ResetScales()

            frmMain.GraphicsPlaneSectionView.ZoomMargin = 10.0
            frmMain.GraphicsPlaneSectionView.InitializeCoordinates()
            frmMain.GraphicsPlaneSectionView.ResetScales()
            ' Only the plan and profile views are redrawn here. The section view is handled below,
            ' where everything is hidden except the first section and the view zooms to it.
            frmMain.GraphicsPlanePlanView.RedrawAll()
            frmMain.GraphicsPlaneProfileView.RedrawAll()

            Try
                ' Load first section into the section view
                With frmMain.TreeViewSections
                    ' TreeViewSections.Nodes(0) is the first alignment's section holder, created
                    ' in LoadAllAlignments, and its first child comes from LoadCrossSections. The
                    ' empty Catch below swallows any failure in this block, so a file without
                    ' cross sections still finishes loading.
                    If .Nodes.Count > 0 Then
                        If .Nodes(0).Nodes.Count > 0 Then
                            .SelectedNode = .Nodes(0).Nodes(0)

                            ' Hide all other objects from the section view but the selected section
                            frmMain.GraphicsPlaneSectionView.HideAllObjects()
                            ' ZoomToObjects receives the Key from the node's DictionaryEntry Tag.
                            ' For station nodes that Key is the station followed by section-view
                            ' object indices.
                            frmMain.GraphicsPlaneSectionView.ZoomToObjects(CType(.Nodes(0).Nodes(0).Tag, DictionaryEntry).Key)
                        End If
                    End If

                End With
            Catch ex As Exception

            End Try
            ' Repaints the whole form after the views have been redrawn.
            frmMain.Refresh()

        Catch ex As Exception
            ' Reached only for failures outside the inner parse block, for example when the file
            ' cannot be opened. In that case nothing is refit or redrawn.
            frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try


    End Sub

    ''' <summary>
    ''' Builds the plan tree from the root's direct children only. Each recognised element is passed
    ''' to its group loader under one new "LandXML" root node. The Alignments list and PlanFeatures
    ''' are reset here, but TreeViewPlan is not cleared here; the new root is appended to it.
    ''' </summary>
    Private Sub LoadAllLandXML(ByRef documentElement As XmlElement)

        ' Clear some data
        Alignments = New List(Of DictionaryEntry)
        ' Reset before any group loader runs, so plan features from a previous file are dropped.
        PlanFeatures = New SortedList()

        '---------------------------------------------------------------
        ' Create the tree structure for all the data
        ' At the same time it will load everything so clicking on a node will refresh the graphics window accordingly
        '---------------------------------------------------------------

        ' First create the root node LandXML
        Dim rootTreeNode As TreeNode = New TreeNode("LandXML", 0, 0)
        ' Tree nodes start checked, which matches the Show flag set on the drawing objects the
        ' loaders add.
        rootTreeNode.Checked = True

        ' Create Children for the root - this is the first level of data
        Dim currentTreeNode As TreeNode = rootTreeNode ' will load current on to this in create function

        ' Step through each node and set 
        For Each current As XmlNode In documentElement.ChildNodes
            ' A comment has no Attributes collection, so calling SetNamespace on it would fail.
            ' Comments are skipped before that call.
            If current.GetType() Is GetType(XmlComment) Then
                ' ignore comments
                Continue For
            Else
                ' Check the namespace of this xml node
                SetNamespace(current)

            End If

            ' The name can carry a prefix. For example, "dsrvw:Surfaces" becomes "Surfaces" after
            ' the split below, so documents with a prefix and without one reach the same Case.
            Dim elementName As String = current.Name

            ' Check if the name is full path or with namespace included.  If namespace included, only get name
            If InStr(elementName, ":", CompareMethod.Text) > 0 Then
                ' Takes the part after the first colon. A name with no colon is left as it is by
                ' the InStr check above.
                elementName = elementName.Split(":")(1)
            End If

            ' Check the node name
            Select Case elementName
                ' Under Option Compare Text, Select Case ignores case, so an element written
                ' "surfaces" is also dispatched here.
                Case "Surfaces" '/dsrvw:LandXML/dsrvw:Surfaces
                    ' Create all surface related treenodes
                    LoadAllSurfaces(current, currentTreeNode)

                Case "CgPoints" '/dsrvw:LandXML/dsrvw:CgPoints
                    LoadAllCgPointGroups(current, currentTreeNode)


                Case "Parcels" '/dsrvw:LandXML/dsrvw:Parcels
                    '/dsrvw:LandXML/dsrvw:Parcels/dsrvw:Parcel
                    LoadAllParcelGroups(current, currentTreeNode)

                Case "Alignments"
                    LoadAllAlignmentGroups(current, currentTreeNode)

                ' Pipe networks and plan features go to loaders that receive the same root tree
                ' node as the other groups.
                Case "PipeNetworks" '/dsrvw:LandXML
                    ' Version 1.2
                    LoadAllPipeNetworks(current, currentTreeNode)

                Case "PlanFeatures" '/dsrvw:LandXML
                    LoadAllPlanFeatures(current, currentTreeNode)

                ' Any other top-level element is ignored, but it still went through SetNamespace
                ' and still goes through ResetNamespace below.
                Case Else
            End Select

            ' Reset the namespace
            ResetNamespace()


        Next

        ' add these to the treeview and expand
        frmMain.TreeViewPlan.Nodes.Add(rootTreeNode)
        ' The root is added after every group has been built, so the tree view receives the
        ' finished structure in one Add.
        rootTreeNode.Expand()

    End Sub

    ''' <summary>
    ''' Replaces nsmgr with a new manager on every call and binds "lx" to the document default. If
    ''' the element declares its own unprefixed default namespace, "lx" is rebound to that URI, so
    ''' the group loader's XPath queries match the element's children. The node passed in must have
    ''' an Attributes collection.
    ''' </summary>
    Public Sub SetNamespace(ByVal xmlnode1 As XmlNode)


        nsmgr = New XmlNamespaceManager(xDoc.NameTable)
        nsmgr.AddNamespace("lx", defaultNamespace)
        currentNamespace = defaultNamespace

        ' GetNamedItem("xmlns") finds only an unprefixed default declaration. Prefixed
        ' declarations such as xmlns:x do not change the binding.
        Dim n As XmlNode = xmlnode1.Attributes.GetNamedItem("xmlns")
        If n IsNot Nothing Then
            currentNamespace = n.InnerText
            ' The default binding is removed first, so "lx" resolves to the element's own
            ' namespace rather than the document one.
            nsmgr.RemoveNamespace("lx", defaultNamespace)
            nsmgr.AddNamespace("lx", n.InnerText)
        End If

    End Sub


    ''' <summary>
    ''' Undoes SetNamespace after a top-level group, so "lx" again means the document default.
    ''' Failures are logged and not rethrown, so one group's namespace trouble does not stop the
    ''' loop in LoadAllLandXML.
    ''' </summary>
    Public Sub ResetNamespace()
        Try
            ' Remove the custom namespace we added and re add the original one
            nsmgr.RemoveNamespace("lx", currentNamespace)
            nsmgr.AddNamespace("lx", defaultNamespace)
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try

    End Sub


#End Region

#Region "Surface Functions"

    ''' <summary>
    ''' Loads all the surfaces into the tree node structure, does not need to clear old data
    ''' </summary>
    ''' <remarks>Example data source: /dsrvw:LandXML/dsrvw:Surfaces/dsrvw:Surface</remarks>
    Private Sub LoadAllSurfaces(ByRef current As XmlNode, ByVal rootTreeNode As TreeNode)

        ' If LoadSurfaceGroup throws, for example on a Surface without a name attribute, the Add
        ' below is skipped and the whole Surfaces node is left out of the tree. Drawing objects
        ' already added to the plan view stay there.
        Try
            ' First create the Surfaces node
            Dim surfTreeNode As TreeNode = New TreeNode(current.Name, 0, 0)
            surfTreeNode.Checked = True

            ' Load every surface of the group
            LoadSurfaceGroup(surfTreeNode, current)

            ' add to the root
            rootTreeNode.Nodes.Add(surfTreeNode)

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Loads all surfaces into a single treenode
    ''' </summary>
    Private Sub LoadSurfaceGroup(ByRef oTreeNode As TreeNode, ByRef xmlNode As XmlNode)

        ' ".//" finds Surface elements at any depth below the group element, not only its direct
        ' children.
        For Each n As XmlNode In xmlNode.SelectNodes(".//lx:Surface", nsmgr)


            ' The name attribute is required here. A missing one makes .Value throw, and because
            ' there is no Try in this method, the rest of the group is abandoned.
            Dim newNode As New TreeNode(n.Attributes.GetNamedItem("name").Value, 0, 0)
            newNode.Checked = True

            ' The surface's subtree is filled before its node is attached to the group node.
            LoadSurface(newNode, n)

            oTreeNode.Nodes.Add(newNode)
        Next

    End Sub

    ''' <summary>
    ''' Loads a single surface into a treenode
    ''' </summary>
    Private Sub LoadSurface(ByRef oTreeNode As TreeNode, ByVal xmlNode As XmlNode)

        Dim xmlDef As XmlNode
        ' Builds a Definition branch (Pnts, then Faces) and a SourceData branch (Contours,
        ' Breaklines, Boundaries) under the surface node. A failure anywhere stops this surface,
        ' and the branches already attached stay in place.
        Try

            ' ".//" searches all descendants, and only the first Definition found is used.
            xmlDef = xmlNode.SelectSingleNode(".//lx:Definition", nsmgr)

            If xmlDef IsNot Nothing Then

                ' Fallback prefix used when the surface has no name. The name becomes part of
                ' every point key, so faces can find the points of the same surface.
                Dim surfName As String = "SurfaceName"

                ' Try to get the surface name
                Dim n As XmlNode = Nothing
                n = xmlNode.Attributes.GetNamedItem("name")
                If n IsNot Nothing Then
                    surfName = n.Value
                End If

                Dim defGroup As New TreeNode("Definition", 0, 0)
                defGroup.Checked = True
                ' create a node for definitions
                Dim tnDef As TreeNode = defGroup

                ' Pnts is looked up inside Definition. Faces, further down, is looked up from the
                ' surface element itself, so it is found anywhere below the surface.
                Dim defNode As XmlNode = xmlDef.SelectSingleNode(".//lx:Pnts", nsmgr)
                If defNode IsNot Nothing Then
                    ' create a node for definition points
                    Dim defGroupNode As New TreeNode("Pnts", 0, 0)
                    defGroupNode.Checked = True
                    Dim tnPnts As TreeNode = defGroupNode

                    ' Load all points into the node
                    LoadSurfacePnts(surfName, tnPnts, defNode)

                    ' Add to definitions node
                    tnDef.Nodes.Add(tnPnts)

                End If

                ' Get Faces
                Dim facesNode As XmlNode = xmlNode.SelectSingleNode(".//lx:Faces", nsmgr)
                ' Faces are loaded after Pnts because LoadSurfaceFaces finds each vertex through
                ' ptMgr, which LoadSurfacePnts has just filled. Reversing the order would leave
                ' every face unresolved.
                If facesNode IsNot Nothing Then
                    ' create a node for definition faces
                    Dim defGroupNode As New TreeNode("Faces", 0, 0)
                    defGroupNode.Checked = True
                    Dim tnFaces As TreeNode = defGroupNode

                    ' Load all faces into the node
                    LoadSurfaceFaces(surfName, tnFaces, facesNode)

                    ' Add to definitions node
                    tnDef.Nodes.Add(tnFaces)

                End If

                ' An empty Definition, with neither Pnts nor Faces, adds no node to the tree.
                If defNode IsNot Nothing OrElse facesNode IsNot Nothing Then
                    ' Add defintions node to tree
                    oTreeNode.Nodes.Add(tnDef)
                End If

            End If


            ' Get Source Data
            xmlDef = xmlNode.SelectSingleNode(".//lx:SourceData", nsmgr)
            ' SourceData is handled whether or not a Definition exists, because the Definition
            ' block above is skipped only when that element is missing.
            If xmlDef IsNot Nothing Then
                ' Get Surface Name to ensure unique point ids

                Dim diagramName As String = "SourceData"
                Dim n As XmlNode = xmlNode.Attributes.GetNamedItem("name")
                If n IsNot Nothing Then
                    diagramName = n.Value
                End If

                ' The SourceData node is attached even when it has no Contours, Breaklines or
                ' Boundaries child.
                Dim sourceData As New TreeNode("SourceData", 0, 0)
                sourceData.Checked = True
                Dim tnSource As TreeNode = sourceData

                ' load all contours
                Dim defNode As XmlNode = xmlDef.SelectSingleNode(".//lx:Contours", nsmgr)
                ' SelectSingleNode loads only the first Contours, Breaklines and Boundaries
                ' element found under SourceData.
                If defNode IsNot Nothing Then
                    Dim contourGroup As New TreeNode("Contours", 0, 0)
                    contourGroup.Checked = True
                    Dim tnContours As TreeNode = contourGroup
                    LoadSurfaceContours(tnContours, defNode)

                    ' Add to surface Source node
                    tnSource.Nodes.Add(tnContours)
                End If

                ' Load Breaklines
                defNode = xmlDef.SelectSingleNode(".//lx:Breaklines", nsmgr)
                If defNode IsNot Nothing Then
                    Dim breakGroup As New TreeNode("Breaklines", 0, 0)
                    breakGroup.Checked = True
                    Dim tnBreak As TreeNode = breakGroup
                    LoadSurfaceBreaklines(tnBreak, defNode)

                    ' Add to surface Source node
                    tnSource.Nodes.Add(tnBreak)
                End If

                'Load boundaries
                defNode = xmlDef.SelectSingleNode(".//lx:Boundaries", nsmgr)
                If defNode IsNot Nothing Then
                    Dim boundGroup As New TreeNode("Boundaries", 0, 0)
                    boundGroup.Checked = True
                    Dim tnBound As TreeNode = boundGroup
                    LoadSurfaceBoundaries(tnBound, defNode)

                    ' Add to surface Source node
                    tnSource.Nodes.Add(tnBound)
                End If

                ' add the source node to the tree
                oTreeNode.Nodes.Add(tnSource)

            End If

        Catch ex As Exception
            ' Reported on the status bar as well as the log. Nodes and drawing objects created for
            ' this surface before the failure are kept.
            frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns every PntList2D or PntList3D child of each Boundary into one polyline DrawObject in
    ''' the plan view. Each list gets a tree node labelled with the boundary's bndType. Nested Try
    ''' blocks keep one bad list or boundary from stopping the others.
    ''' </summary>
    Private Sub LoadSurfaceBoundaries(ByRef oTreeNode As TreeNode, ByVal xmlNode As XmlNode)

        Try
            ' Boundary elements are searched at any depth under the Boundaries node.
            Dim xmlBoundaryList As XmlNodeList = xmlNode.SelectNodes(".//lx:Boundary", nsmgr)

            For i As Integer = 0 To xmlBoundaryList.Count - 1
                ' loop thru each boundary
                Dim contour As XmlNode = xmlBoundaryList(i)

                ' The label falls back to "Boundary" when there is no bndType attribute.
                Dim elev As String = "Boundary"
                Dim attr As XmlNode = contour.Attributes.GetNamedItem("bndType")
                If attr IsNot Nothing Then elev = attr.Value


                Try
                    Dim list2D As XmlNode
                    ' The point lists are found among ChildNodes rather than through XPath, so
                    ' they are matched by their Name below.
                    For Each list2D In contour.ChildNodes

                        Dim dimension As Integer = 0

                        ' CompareTo is case-sensitive and is not affected by Option Compare Text.
                        ' A prefixed name such as "lx:PntList2D" does not match, so that list
                        ' would be skipped.
                        If list2D.Name.CompareTo("PntList2D") = 0 Then
                            dimension = 2
                        End If
                        If list2D.Name.CompareTo("PntList3D") = 0 Then
                            dimension = 3
                        End If

                        ' dimension is the token stride: 2 for x/y pairs, 3 for triples. The third
                        ' value of a triple is never read, so boundaries are drawn flat.
                        If dimension > 0 Then
                            Dim plist As New List(Of DrawPoint)
                            ' Tokens are split on single spaces only. Any other whitespace stays
                            ' inside a token and makes CDbl throw; the inner Catch logs that and
                            ' keeps the points already parsed.
                            Dim vals() As String = Trim(list2D.InnerText).Split(" ")

                            Try
                                ' The upper bound leaves out an incomplete final group. For
                                ' example, 7 tokens with stride 3 give j = 0 and 3, and the
                                ' seventh token is ignored. Six tokens with stride 2 give j = 0, 2
                                ' and 4.
                                For j As Integer = 0 To vals.Length - dimension Step dimension
                                    ' Each pair is passed second value first. LandXML writes
                                    ' northing before easting.
                                    Dim pt As New DrawPoint(CDbl(vals(j + 1)), CDbl(vals(j)))
                                    pt.PointName = "BLPT"
                                    pt.PType = DrawPoint.PointType.P
                                    plist.Add(pt)
                                Next
                            Catch ex As Exception
                                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                            End Try

                            Dim cDraw As New DrawObject
                            cDraw.Show = True
                            cDraw.GeomType = Styles.Boundary.ToString
                            ' n points give n-1 segments. A list with one point, or none, still
                            ' produces an object, but it has no elements.
                            For l As Integer = 0 To plist.Count - 2

                                Dim de1 As DrawingElement = New DrawingElement()
                                With de1
                                    .DrawElementType = DrawingElement.ElementType.Line
                                    .StartPoint = plist(l)
                                    .EndPoint = plist(l + 1)
                                End With

                                cDraw.AddDrawElement(de1)
                            Next

                            ' The index returned here is kept as the tree node's Tag Key, which is
                            ' how a node finds its graphic later.
                            Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(cDraw)


                            Dim newNode As New TreeNode(elev, 0, 0)
                            newNode.Checked = True
                            newNode.Tag = New DictionaryEntry(ci, Nothing)
                            oTreeNode.Nodes.Add(newNode)

                            plist.Clear()

                        End If

                    Next

                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                End Try
            Next
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Same structure as LoadSurfaceBoundaries, with Breakline elements, the Breakline style, and
    ''' the name attribute as the label.
    ''' </summary>
    Private Sub LoadSurfaceBreaklines(ByRef oTreeNode As TreeNode, ByVal xmlNode As XmlNode)

        Try
            Dim xmlBreaklineList As XmlNodeList = xmlNode.SelectNodes(".//lx:Breakline", nsmgr)

            For i As Integer = 0 To xmlBreaklineList.Count - 1
                ' loop thru each breakline
                Dim contour As XmlNode = xmlBreaklineList(i)
                ' get name attribute if exists

                Dim elev As String = "Breakline"
                ' The label falls back to "Breakline" when the breakline has no name.
                Dim attr As XmlNode = contour.Attributes.GetNamedItem("name")
                If attr IsNot Nothing Then elev = attr.Value


                Try
                    Dim list2D As XmlNode
                    For Each list2D In contour.ChildNodes

                        Dim dimension As Integer = 0

                        If list2D.Name.CompareTo("PntList2D") = 0 Then
                            dimension = 2
                        End If
                        If list2D.Name.CompareTo("PntList3D") = 0 Then
                            dimension = 3
                        End If

                        If dimension > 0 Then
                            Dim plist As New List(Of DrawPoint)
                            Dim vals() As String = Trim(list2D.InnerText).Split(" ")

                            Try
                                ' Stride 2 or 3 as for boundaries. A 3D breakline is drawn in plan
                                ' from its first two values only.
                                For j As Integer = 0 To vals.Length - dimension Step dimension
                                    Dim pt As New DrawPoint(CDbl(vals(j + 1)), CDbl(vals(j)))
                                    pt.PointName = "BLPT"
                                    pt.PType = DrawPoint.PointType.P
                                    plist.Add(pt)
                                Next
                            Catch ex As Exception
                                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                            End Try

                            Dim cDraw As New DrawObject
                            cDraw.Show = True
                            ' Only the style differs from boundaries. The points carry the same
                            ' "BLPT" name.
                            cDraw.GeomType = Styles.Breakline.ToString
                            For l As Integer = 0 To plist.Count - 2

                                Dim de1 As DrawingElement = New DrawingElement()
                                With de1
                                    .DrawElementType = DrawingElement.ElementType.Line
                                    .StartPoint = plist(l)
                                    .EndPoint = plist(l + 1)
                                End With

                                cDraw.AddDrawElement(de1)
                            Next

                            Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(cDraw)


                            Dim newNode As New TreeNode(elev, 0, 0)
                            newNode.Checked = True
                            newNode.Tag = New DictionaryEntry(ci, Nothing)
                            oTreeNode.Nodes.Add(newNode)

                            plist.Clear()

                        End If

                    Next

                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                End Try
            Next
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Works in two passes. The first builds one DrawObject per PntList2D and tags every segment
    ''' with its contour's elevation, while tracking the lowest and highest elev over all contours.
    ''' The second stamps that overall range on every segment, so each element carries the range of
    ''' the whole contour set.
    ''' </summary>
    Private Sub LoadSurfaceContours(ByRef oTreeNode As TreeNode, ByVal xmlNode As XmlNode)
        Try
            Dim xmlContourList As XmlNodeList = xmlNode.SelectNodes(".//lx:Contour", nsmgr)

            ' With no elev attribute anywhere, the range stays 0 to 0.
            Dim first As Boolean = True
            Dim maxZ As Double = 0.0
            Dim minZ As Double = 0.0
            Dim curZ As Double = 0.0

            For i As Integer = 0 To xmlContourList.Count - 1
                ' loop thru each contour
                Dim contour As XmlNode = xmlContourList(i)
                ' get elevation attribute is exists
                Dim attr As XmlNode = contour.Attributes.GetNamedItem("elev")
                ' Without an elev attribute the label is "Elev", and curZ keeps the previous
                ' contour's value (0 for the first), so the segments get that elevation.
                Dim elev As String = "Elev"
                If attr IsNot Nothing Then
                    elev = attr.Value

                    curZ = Convert.ToDouble(elev)

                    If first Then
                        maxZ = curZ
                        minZ = curZ
                        first = False
                    Else
                        If curZ > maxZ Then maxZ = curZ
                        If curZ < minZ Then minZ = curZ
                    End If

                End If

                Try
                    Dim list2D As XmlNode
                    For Each list2D In contour.ChildNodes

                        If list2D.Name.CompareTo("PntList2D") = 0 Then
                            Dim plist As New List(Of DrawPoint)
                            Dim vals() As String = Trim(list2D.InnerText).Split(" ")

                            Try
                                ' Only 2D pairs are read here. With 5 tokens, j takes 0 and 2, and
                                ' the fifth token is ignored.
                                For j As Integer = 0 To vals.Length - 2 Step 2
                                    Dim pt As New DrawPoint(CDbl(vals(j + 1)), CDbl(vals(j)))
                                    pt.PointName = "CPT"
                                    pt.PType = DrawPoint.PointType.P
                                    plist.Add(pt)
                                Next
                            Catch ex As Exception
                                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                            End Try

                            Dim cDraw As New DrawObject
                            cDraw.Show = True
                            cDraw.GeomType = Styles.Contour.ToString
                            For l As Integer = 0 To plist.Count - 2

                                Dim de1 As DrawingElement = New DrawingElement()
                                With de1
                                    ' LineContour elements carry their own elevation, unlike the
                                    ' plain Line elements used for boundaries and breaklines.
                                    .DrawElementType = DrawingElement.ElementType.LineContour
                                    .StartPoint = plist(l)
                                    .EndPoint = plist(l + 1)
                                    .Elevation = curZ
                                End With

                                cDraw.AddDrawElement(de1)
                            Next

                            Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(cDraw)


                            Dim newNode As New TreeNode(elev, 0, 0)
                            newNode.Checked = True
                            newNode.Tag = New DictionaryEntry(ci, Nothing)
                            oTreeNode.Nodes.Add(newNode)

                            plist.Clear()

                        End If
                    Next

                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                End Try

            Next


            ' Loop thru the contour graphics objects to update the vertexElevationRange
            For Each tn As TreeNode In oTreeNode.Nodes
                ' Every node here was added by the first pass, so its Tag Key is a plan-view index
                ' that GetDrawObjectAt can resolve.
                Try


                ' Get current contour obj
                Dim cOb As DrawObject = frmMain.GraphicsPlanePlanView.GetDrawObjectAt(CType(tn.Tag, DictionaryEntry).Key)

                If cOb.Elements.Count > 0 Then
                    For j As Integer = 0 To cOb.Elements.Count - 1
                        Dim r As DrawingElement = cOb.Elements(j)

                            ' Extents takes the maximum first and the minimum second, the same
                            ' order used for faces.
                            r.VerticalExtents = New DrawingElement.Extents(maxZ, minZ)
                    Next
                End If

                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                End Try
            Next



        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Each P element becomes a DrawObject holding one XPoint element in the plan view and a tree
    ''' node. The point is also registered in ptMgr with its Z, which is where LoadSurfaceFaces
    ''' looks it up.
    ''' </summary>
    Private Sub LoadSurfacePnts(ByVal strSurfName As String, ByRef oTreeNode As TreeNode, ByVal xmlNode As XmlNode)

        Try
            ' P elements are found at any depth under Pnts.
            Dim xmlPnts As XmlNodeList = xmlNode.SelectNodes(".//lx:P", nsmgr)

            For i As Integer = 0 To xmlPnts.Count - 1
                Dim surfPoint As New DrawObject
                Dim nd As XmlNode = xmlPnts(i)

                ' Points without an id attribute are all named "ID", so they cannot be told apart
                ' when faces look them up.
                Dim strID As String = "ID"
                Dim attr As XmlNode = nd.Attributes.GetNamedItem("id")
                If attr IsNot Nothing Then strID = attr.Value
                surfPoint.Name = strID

                surfPoint.GeomType = Styles.Point.ToString
                Dim sdp As DrawPoint = GetDrawPoint(nd.InnerText)
                Dim dz As Double = GetDrawPointZ(nd.InnerText)
                sdp.PType = DrawPoint.PointType.P
                ' Spaces are removed from the id and the surface name here. LoadSurfaceFaces
                ' removes them from its lookup keys too, so both sides agree.
                sdp.PointName = strID.Replace(" ", "")
                sdp.ParentName = strSurfName.Replace(" ", "")
                ' The point and its Z are registered separately from the drawing, and faces use
                ' this registration rather than the plan view.
                ptMgr.AddGrPoint(sdp, dz)

                Dim de1 As DrawingElement = New DrawingElement()
                With de1
                    .DrawElementType = DrawingElement.ElementType.XPoint
                    .CenterPoint = sdp
                    ' The element ID keeps the id as written, spaces included.
                    .ID = strID
                End With
                surfPoint.AddDrawElement(de1)

                Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(surfPoint)

                Dim newNode As New TreeNode(strID, 0, 0)
                newNode.Checked = True
                newNode.Tag = New DictionaryEntry(ci, Nothing)
                oTreeNode.Nodes.Add(newNode)

            Next
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the three vertex ids of each F element in ptMgr. A face whose three points are all
    ''' found becomes its own Face DrawObject. Ids that are not found are logged and the face is
    ''' skipped. A second pass then stamps the elevation and slope range of the whole surface on
    ''' every face.
    ''' </summary>
    Private Sub LoadSurfaceFaces(ByVal sSurfName As String, ByRef oTreeNode As TreeNode, ByVal xmlNode As XmlNode)

        Try

            ' "./" reads only the direct F children of Faces, unlike the ".//" searches used
            ' elsewhere in this module.
            Dim xmlFaceList As IEnumerator = xmlNode.SelectNodes("./lx:F", nsmgr).GetEnumerator

            ' set empty values
            Dim first As Boolean = True
            Dim zMax As Double = 0.0
            Dim zMin As Double = 0.0
            Dim slopeMax As Double = 0.0
            Dim slopeMin As Double = 0.0

            While xmlFaceList.MoveNext
                ' loop thru each face
                Dim face As XmlNode = xmlFaceList.Current

                ' There is no Trim before the split, so a leading space makes the first token
                ' empty. Fewer than three tokens shows a message and leaves the method, and then
                ' the range pass never runs for faces already added.
                Dim vals() As String = face.InnerText.Split(" ")
                If vals.Length < 3 Then
                    MessageBox.Show("Error in split")
                    Exit Sub
                End If

                ' order of points, check for white space
                Dim pointId1 As String = (sSurfName & "." & vals(0)).Replace(" ", "").Replace(vbCrLf, "").Replace(vbCr, "")
                Dim pointId2 As String = (sSurfName & "." & vals(1)).Replace(" ", "").Replace(vbCrLf, "").Replace(vbCr, "")
                Dim pointId3 As String = (sSurfName & "." & vals(2)).Replace(" ", "").Replace(vbCrLf, "").Replace(vbCr, "")

                Dim p1 As DrawPoint = ptMgr.GetGrPoint(pointId1)
                Dim p2 As DrawPoint = ptMgr.GetGrPoint(pointId2)
                Dim p3 As DrawPoint = ptMgr.GetGrPoint(pointId3)

                ' Z values are fetched with the same keys, separately from the points.
                Dim z1 As Double = ptMgr.GetGrPointZ(pointId1)
                Dim z2 As Double = ptMgr.GetGrPointZ(pointId2)
                Dim z3 As Double = ptMgr.GetGrPointZ(pointId3)


                If p1 IsNot Nothing AndAlso p2 IsNot Nothing AndAlso p3 IsNot Nothing Then
                    Dim cDraw As New DrawObject
                    cDraw.GeomType = Styles.Face.ToString

                    ' Example: z1 = 10, z2 = 12, z3 = 8 gives a face maximum of 12 and a minimum
                    ' of 8. The ElseIf is enough because one value cannot be both above the
                    ' maximum and below the minimum.
                    Dim maxFaceZ As Double = z1
                    Dim minFaceZ As Double = z1

                    If z2 > maxFaceZ Then
                        maxFaceZ = z2
                    ElseIf z2 < minFaceZ Then
                        minFaceZ = z2
                    End If
                    If z3 > maxFaceZ Then
                        maxFaceZ = z3
                    ElseIf z3 < minFaceZ Then
                        minFaceZ = z3
                    End If

                    ' Set the overall max and min elevation range for the surface
                    If first Then
                        zMax = maxFaceZ
                        zMin = minFaceZ
                    Else
                        ' Set Elevation Min and Max
                        If maxFaceZ > zMax Then
                            zMax = maxFaceZ
                        End If
                        If minFaceZ < zMin Then
                            zMin = minFaceZ

                        End If

                    End If

                    ' Add a face element
                    Dim de1 As DrawingElement = New DrawingElement()
                    With de1
                        .DrawElementType = DrawingElement.ElementType.Face
                        .StartPoint = p1
                        .CenterPoint = p2
                        .EndPoint = p3
                        .StartPointZ = z1
                        .CenterPointZ = z2
                        .EndPointZ = z3
                    End With
                    ' get face slope
                    Dim slope As Double = de1.Slope
                    ' Slope is read only after all three points and their Z values are set on the
                    ' element.
                    If first Then
                        first = False
                        slopeMax = slope
                        slopeMin = slope
                    Else

                        If slope < slopeMin Then
                            slopeMin = slope

                        End If
                        If slope > slopeMax Then
                            slopeMax = slope

                        End If
                    End If


                    cDraw.AddDrawElement(de1)
                    Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(cDraw)

                    Dim newNode As New TreeNode(Styles.Face.ToString(), 0, 0)
                    newNode.Checked = True
                    newNode.Tag = New DictionaryEntry(ci, Nothing)
                    oTreeNode.Nodes.Add(newNode)

                Else
                    ' Each id that is not found is logged on its own, and the face gets no drawing
                    ' object and no tree node.
                    If p1 Is Nothing Then WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & String.Format("Face ERROR, Point id not found: {0}", pointId1), True)
                    If p2 Is Nothing Then WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & String.Format("Face ERROR, Point id not found: {0}", pointId2), True)
                    If p3 Is Nothing Then WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & String.Format("Face ERROR, Point id not found: {0}", pointId3), True)

                End If
            End While


            ' Loop thru the Face graphics objects to update the 
            ' vertexElevationRange
            ' slopeRange
            For Each tn As TreeNode In oTreeNode.Nodes
                ' All faces of this surface receive the same surface-wide extents. A face object
                ' holds only one element, so only Elements(0) is updated.
                Try

                    ' Get current face obj
                    Dim cOb As DrawObject = frmMain.GraphicsPlanePlanView.GetDrawObjectAt(CType(tn.Tag, DictionaryEntry).Key)

                    If cOb.Elements.Count > 0 Then
                        ' with face elements there is only one element in the graphics object
                        Dim d As DrawingElement = cOb.Elements(0)

                        d.VerticalExtents = New DrawingElement.Extents(zMax, zMin)
                        d.SlopeExtents = New DrawingElement.Extents(slopeMax, slopeMin)

                    End If

                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                End Try
            Next

        Catch ex As Exception
            ' Status bar and log report the failure. Faces added before it stay in the plan view
            ' without their extents.
            frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

#End Region

#Region "Coordinate Geometry Functions"

    ''' <summary>
    ''' Loads all coordinate geometry entities into the tree node structure
    ''' </summary>
    ''' <remarks>Example data source: /dsrvw:LandXML/dsrvw:CgPoints</remarks>
    Private Sub LoadAllCgPointGroups(ByRef current As XmlNode, ByVal rootTreeNode As TreeNode)
        ' Builds one tree node per CgPoints group. Example: element "CgPoints" with name "Control"
        ' gives the label "CgPoints - Control". current.Name keeps any prefix. The points
        ' themselves are loaded by LoadAllCgPoints.
        Try
            ' Create cg Points node if it doesn't exist
            ' Create 1 node for each type of cgpoint with attributes in order of precident:
            ' If it has a name it is assumed to be an original control point
            ' if it has a @pntRef attribute it is determined to be a pi point generated in some sort of calculation
            '
            ' @name attribute:
            ' @desc attribute: mapped to field
            ' @state attribute: ignore, mapped to field
            ' @oID attribute: map to field (text) used in case of monument
            ' @pntSurv attribute: Monument type styling
            ' @pointGeometry attribute: 

            Dim groupText As String = current.Name

            ' The group's name attribute is optional and is only appended to the label.
            If current.Attributes.GetNamedItem("name") IsNot Nothing Then
                groupText &= " - " & current.Attributes.GetNamedItem("name").Value
            End If


            Dim cgGroup As New TreeNode(groupText, 0, 0)
            cgGroup.Checked = True


            ' Load all the cg points of the group
            LoadAllCgPoints(cgGroup, current)

            ' LoadAllCgPoints catches its own errors point by point, so the group node is added
            ' even when some points fail.
            rootTreeNode.Nodes.Add(cgGroup)

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' A CgPoint with a name is parsed, registered in ptMgr with its Z, and drawn as a Point or, if
    ''' it has pntSurv, as a Monument. A CgPoint without a name but with a pntRef is drawn again
    ''' from the named point it refers to. A pntRef therefore resolves only to a point registered
    ''' earlier, from this group or an earlier one.
    ''' </summary>
    Private Sub LoadAllCgPoints(ByRef oCgGroup As TreeNode, ByRef xmlCgPointGroup As XmlNode)

        For Each n As XmlNode In xmlCgPointGroup.SelectNodes(".//lx:CgPoint", nsmgr)
            Dim i As Integer = 0
            Dim name As String = ""
            Try
                Dim dobj As New DrawObject
                Dim p As XmlNode = n
                i += 1

                Try
                    ' A name attribute wins even when pntRef is also present.
                    If p.Attributes.GetNamedItem("name") IsNot Nothing Then
                        name = p.Attributes.GetNamedItem("name").Value
                        ' An empty name jumps to nextNode, so the point is neither registered nor
                        ' drawn. Under Option Compare Text this is a text comparison.
                        If name = "" Then
                            GoTo nextNode
                        End If
                        dobj.Name = name

                        If p.InnerText Is "" Then
                            WriteLog("Warning: Point - " & name & ", contains no coordinate data.", True)
                        Else
                            Dim dp As DrawPoint = GetDrawPoint(p.InnerText)
                            dp.PType = DrawPoint.PointType.COGO
                            dp.PointName = name

                            'Check for survey monument point
                            Dim xattr As XmlNode = p.Attributes.GetNamedItem("pntSurv")
                            ' Any pntSurv attribute marks the point as a monument, and its value
                            ' is stored on the point. Later pntRef points use that stored value as
                            ' their style.
                            If xattr IsNot Nothing Then
                                dp.Monument = xattr.Value
                            End If

                            ' Add in the Z component
                            Dim dz As Double = GetDrawPointZ(p.InnerText)

                            ' Registered before drawing, so later pntRef entries can find the
                            ' point by name through GetCgPoint.
                            ptMgr.AddCgPoint(dp, dz)

                            Dim de1 As DrawingElement = New DrawingElement()

                            ' set objext styles
                            dobj.GeomType = Styles.CgPoint.ToString

                            de1.DrawElementType = DrawingElement.ElementType.Point

                            If xattr IsNot Nothing Then
                                dobj.GeomType = Styles.Monument.ToString
                                de1.DrawElementType = DrawingElement.ElementType.Monument
                            End If

                            xattr = p.Attributes.GetNamedItem("pointGeometry")
                            ' pointGeometry values "curve" and "point" are matched without regard
                            ' to case by Select Case. Any other value, or no attribute, leaves
                            ' NONE.
                            dp.PointGeometry = DrawPoint.PointType.NONE
                            If xattr IsNot Nothing Then
                                Select Case xattr.Value
                                    Case "curve"
                                        dp.PointGeometry = DrawPoint.PointType.CURVE
                                    Case "point"
                                        dp.PointGeometry = DrawPoint.PointType.POINT
                                End Select
                            End If
                            de1.CenterPoint = dp
                            de1.ID = name

                            dobj.AddDrawElement(de1)
                            ' Add the graphics element to the plan view
                            Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(dobj)
                            ' The point keeps the index of its own graphic, which links it back to
                            ' the drawing object.
                            dp.GraphicIndex = ci

                            ' Add the tree node
                            Dim cgPnts As New TreeNode(name, 0, 0)
                            cgPnts.Tag = New DictionaryEntry(ci, Nothing)
                            cgPnts.Checked = True
                            oCgGroup.Nodes.Add(cgPnts)
                        End If
                    Else
                        ' A point without a name and without a pntRef is silently skipped.
                        If p.Attributes.GetNamedItem("pntRef") IsNot Nothing Then

                            ' Get cg point reference data
                            Dim pntref As String = ""
                            pntref = p.Attributes.GetNamedItem("pntRef").Value

                            ' add the name back into the 
                            name = ptMgr.GetCgPoint(pntref).PointName
                            ' Both the label and the drawn point come from the referenced entry,
                            ' so this node shows the referenced point's name.
                            Dim dp As DrawPoint = ptMgr.GetCgPoint(pntref)


                            Dim de1 As DrawingElement = New DrawingElement()
                            de1.DrawElementType = DrawingElement.ElementType.Point

                            ' set objext styles
                            dobj.GeomType = p.Name
                            ' GeomType starts as this element's name. It becomes the stored
                            ' monument value when the referenced point had pntSurv.
                            If dp.Monument IsNot Nothing Then

                                ' Set object style and drawing type to monument
                                dobj.GeomType = dp.Monument
                                de1.DrawElementType = DrawingElement.ElementType.Monument
                            End If
                            de1.CenterPoint = dp
                            de1.ID = name

                            dobj.AddDrawElement(de1)
                            ' Add the graphics element to the plan view
                            Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(dobj)


                            ' Add the tree node

                            Dim cgPnts As New TreeNode(name, 0, 0)
                            cgPnts.Tag = New DictionaryEntry(ci, Nothing)
                            cgPnts.Checked = True
                            oCgGroup.Nodes.Add(cgPnts)

                        End If
                    End If

' The GoTo target sits inside the same Try block, so an empty name leaves the Try normally without
' reaching either Catch.
nextNode:
                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                End Try
            Catch ex As Exception
                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
            End Try
        Next

    End Sub

#End Region

#Region "Parcel Functions"

    ''' <summary>
    ''' Loads all parcels into the tree node structure, does not need to clear old data
    ''' </summary>
    ''' <remarks>Example data source: /dsrvw:LandXML/dsrvw:Parcels/dsrvw:Parcel</remarks>
    Private Sub LoadAllParcelGroups(ByRef current As XmlNode, ByVal rootTreeNode As TreeNode)
        ' One tree node per Parcels group, with one child per Parcel.
        Try

            ' Create Parcel node if it doesn't exist
            Dim parcelGroup As New TreeNode(current.Name, 0, 0)
            parcelGroup.Checked = True


            LoadAllParcels(parcelGroup, current)

            ' add parcels to the root treenode
            rootTreeNode.Nodes.Add(parcelGroup)

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each Parcel becomes one DrawObject whose elements come from the first CoordGeom found under
    ''' it. The object is added to the plan view and a tree node is tagged with its index.
    ''' </summary>
    Private Sub LoadAllParcels(ByRef oTreeNode As TreeNode, ByRef xmlNode As XmlNode)

        For Each p As XmlNode In xmlNode.SelectNodes(".//lx:Parcel", nsmgr)

            ' Get the coordinate geometry for 1 parcel
            Dim xmlCoordGeom As XmlNode = p.SelectSingleNode(".//lx:CoordGeom", nsmgr)

            ' Check for name attribute
            Dim fName As XmlNode = Nothing
            ' Unnamed parcels are labelled "CoordGeom".
            Dim curName As String = "CoordGeom"
            fName = p.Attributes.GetNamedItem("name")

            If fName IsNot Nothing Then curName = fName.Value

            Dim pDrawObj As DrawObject
            Dim newOb As New DrawObject
            newOb.GeomType = Styles.Parcel.ToString
            newOb.Name = curName
            pDrawObj = newOb
            ' Without a CoordGeom the call below fails inside LoadCoordGeometryElement and is
            ' logged there. The empty object is still added to the plan view and the tree.
            LoadCoordGeometryElement(xmlCoordGeom, pDrawObj)


            ' Add to the tree
            Dim tn As New TreeNode(pDrawObj.Name, 0, 0)
            tn.Checked = True

            ' Add the graphics element to the parcel
            Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(pDrawObj)
            ' Tag Key is the plan-view index, as for every other plan node.
            tn.Tag = New DictionaryEntry(ci, Nothing)

            oTreeNode.Nodes.Add(tn)
        Next
    End Sub

    ''' <summary>
    ''' Turns the direct children of a CoordGeom into drawing elements appended in document order.
    ''' Matching uses case-sensitive CompareTo on the full name, so prefixed names are skipped. A
    ''' child loader that fails returns Nothing, and that Nothing is passed to AddDrawElement.
    ''' </summary>
    Private Sub LoadCoordGeometryElement(ByRef coordGeom As XmlNode, ByRef dobj As DrawObject)

        Try
            ' Add children for each parcel segment
            For Each n2 As XmlNode In coordGeom.ChildNodes
                Dim nodeName As String = n2.Name

                If nodeName.CompareTo("Curve") = 0 Then
                    Dim de1 As DrawingElement = LoadArcNode(n2)
                    dobj.AddDrawElement(de1)
                ElseIf nodeName.CompareTo("Spiral") = 0 Then
                    Dim de1 As DrawingElement = LoadSpiralNode(n2)
                    dobj.AddDrawElement(de1)
                ElseIf nodeName.CompareTo("Line") = 0 Then
                    Dim de1 As DrawingElement = LoadLineNode(n2)
                    dobj.AddDrawElement(de1)
                ElseIf nodeName.CompareTo("IrregularLine") = 0 Then
                    Dim de1 As DrawingElement = LoadIrregularLineNode(n2)
                    dobj.AddDrawElement(de1)
                ElseIf nodeName.CompareTo("Chain") = 0 Then
                    Dim de1 As DrawingElement = LoadChainNode(n2)
                    dobj.AddDrawElement(de1)
                End If

            Next

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Start, Center and End are each resolved either through pntRef, by finding the CgPoint with
    ''' that name anywhere in the document, or from the element's own coordinate text. A missing
    ''' Start, Center or End throws, which is logged, and Nothing is returned.
    ''' </summary>
    Private Function LoadArcNode(ByVal curvenode As XmlNode) As DrawingElement
        Try

            ' Get point geometry
            Dim xmlPntStart As XmlNode = curvenode.SelectSingleNode("./lx:Start", nsmgr)
            Dim xmlPntCenter As XmlNode = curvenode.SelectSingleNode("./lx:Center", nsmgr)
            Dim xmlPntEnd As XmlNode = curvenode.SelectSingleNode("./lx:End", nsmgr)

            Dim pstart As DrawPoint = Nothing
            Dim pcenter As DrawPoint = Nothing
            Dim pend As DrawPoint = Nothing

            Dim xmlPntRefStart As XmlNode = xmlPntStart.Attributes.GetNamedItem("pntRef")


            Dim xmlPntRefCenter As XmlNode = xmlPntCenter.Attributes.GetNamedItem("pntRef")
            Dim xmlPntRefEnd As XmlNode = xmlPntEnd.Attributes.GetNamedItem("pntRef")

            If xmlPntRefStart IsNot Nothing Then

                ' If no CgPoint has the referenced name, SelectSingleNode returns Nothing and
                ' reading InnerText throws, so the whole arc is dropped.
                pstart = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefStart.Value & """]", nsmgr).InnerText)
            Else

                pstart = GetDrawPoint(xmlPntStart.InnerText)
            End If

            If xmlPntRefCenter IsNot Nothing Then

                pcenter = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefCenter.Value & """]", nsmgr).InnerText)

            Else

                pcenter = GetDrawPoint(xmlPntCenter.InnerText)
            End If

            If xmlPntRefEnd IsNot Nothing Then

                pend = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefEnd.Value & """]", nsmgr).InnerText)

            Else

                pend = GetDrawPoint(xmlPntEnd.InnerText)
            End If

            Dim de1 As DrawingElement = New DrawingElement()
            With de1
                .DrawElementType = DrawingElement.ElementType.Arc
                .StartPoint = pstart
                .CenterPoint = pcenter
                .EndPoint = pend
            End With


            ' Get attributes
            Dim rotDirection As XmlNode = Nothing
            rotDirection = curvenode.Attributes.GetNamedItem("rot")

            ' Radius and direction are set only when the curve has a rot attribute. Otherwise IsCW
            ' and Radius keep the DrawingElement defaults.
            If rotDirection IsNot Nothing Then
                Dim sweepdir As String = rotDirection.Value
                Dim radius As XmlNode = curvenode.Attributes.GetNamedItem("radius")
                Dim sradius As String = ""


                If radius IsNot Nothing Then
                    sradius = curvenode.Attributes.GetNamedItem("radius").Value
                Else
                    ' Without a radius attribute the radius is computed from the points. The
                    ' Double is turned into text and parsed back by ConvertStringToDouble.
                    sradius = CalculateRadius(pcenter, pstart, pend)
                End If

                ' Only "ccw", in any case, gives a counterclockwise arc. Every other rot value is
                ' treated as clockwise.
                If sweepdir.ToLower.CompareTo("ccw") = 0 Then
                    de1.IsCW = False
                Else
                    de1.IsCW = True
                End If

                Dim r As Double = ConvertStringToDouble(sradius)
                de1.Radius = r
            End If

            Return de1
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the straight-line distance from the center to the end point. Example: center (0, 0)
    ''' and end (3, 4) give 5.
    ''' </summary>
    Private Function CalculateRadius(ByVal pcenter As DrawPoint, ByVal pstart As DrawPoint, ByVal pend As DrawPoint) As Double
        Dim r As Double = 0.0

        Dim a As Double = Math.Pow(pcenter.XCoordinate - pstart.XCoordinate, 2)
        Dim b As Double = Math.Pow(pcenter.YCoordinate - pstart.YCoordinate, 2)

        r = Math.Sqrt(a + b)

        a = Math.Pow(pcenter.XCoordinate - pend.XCoordinate, 2)
        b = Math.Pow(pcenter.YCoordinate - pend.YCoordinate, 2)

        r = Math.Sqrt(a + b)

        Return r
    End Function

    ''' <summary>
    ''' Resolves Start, PI and End the same way as arcs, through pntRef or inline text. None of the
    ''' Spiral's attributes are read, so the element carries points only.
    ''' </summary>
    Private Function LoadSpiralNode(ByVal spiralNode As XmlNode) As DrawingElement
        Try

            Dim de1 As DrawingElement = New DrawingElement()
            de1.DrawElementType = DrawingElement.ElementType.Spiral

            ' Get point geometry
            Dim xmlPntStart As XmlNode = spiralNode.SelectSingleNode("./lx:Start", nsmgr)
            Dim xmlPntPI As XmlNode = spiralNode.SelectSingleNode("./lx:PI", nsmgr)
            Dim xmlPntEnd As XmlNode = spiralNode.SelectSingleNode("./lx:End", nsmgr)

            Dim pstart As DrawPoint = Nothing
            Dim pend As DrawPoint = Nothing
            Dim ppi As DrawPoint = Nothing

            Dim xmlPntRefStart As XmlNode = xmlPntStart.Attributes.GetNamedItem("pntRef")
            Dim xmlPntRefPI As XmlNode = xmlPntPI.Attributes.GetNamedItem("pntRef")
            Dim xmlPntRefEnd As XmlNode = xmlPntEnd.Attributes.GetNamedItem("pntRef")

            If xmlPntRefStart IsNot Nothing Then
                pstart = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefStart.Value & """]", nsmgr).InnerText)
            Else

                pstart = GetDrawPoint(xmlPntStart.InnerText)
            End If

            If xmlPntRefPI IsNot Nothing Then
                ppi = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefPI.Value & """]", nsmgr).InnerText)

            Else

                ppi = GetDrawPoint(xmlPntPI.InnerText)
            End If

            If xmlPntRefEnd IsNot Nothing Then

                pend = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefEnd.Value & """]", nsmgr).InnerText)

            Else

                pend = GetDrawPoint(xmlPntEnd.InnerText)
            End If

            de1.StartPoint = pstart
            de1.AddDrawPoint(ppi)
            de1.AddDrawPoint(ppi)
            de1.EndPoint = pend

            Return de1

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resolves Start and End through pntRef or inline text, as arcs do, and returns a Line
    ''' element. Any failure is logged and Nothing is returned.
    ''' </summary>
    Private Function LoadLineNode(ByVal linenode As XmlNode) As DrawingElement
        Try


            ' Get point geometry
            Dim xmlPntStart As XmlNode = linenode.SelectSingleNode("./lx:Start", nsmgr)
            Dim xmlPntEnd As XmlNode = linenode.SelectSingleNode("./lx:End", nsmgr)

            Dim xmlPntRefStart As XmlNode = xmlPntStart.Attributes.GetNamedItem("pntRef")
            Dim xmlPntRefEnd As XmlNode = xmlPntEnd.Attributes.GetNamedItem("pntRef")

            Dim pstart As DrawPoint = Nothing
            Dim pend As DrawPoint = Nothing

            If xmlPntRefStart IsNot Nothing Then
                pstart = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefStart.Value & """]", nsmgr).InnerText)
            Else


                pstart = GetDrawPoint(xmlPntStart.InnerText)
            End If

            If xmlPntRefEnd IsNot Nothing Then
                pend = GetDrawPoint(xDoc.SelectSingleNode("//lx:CgPoint[@name=""" & xmlPntRefEnd.Value & """]", nsmgr).InnerText)

            Else

                pend = GetDrawPoint(xmlPntEnd.InnerText)
            End If

            Dim de1 As DrawingElement = New DrawingElement()
            de1.DrawElementType = DrawingElement.ElementType.Line
            de1.StartPoint = pstart
            de1.EndPoint = pend


            Return de1
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

            Return Nothing
        End Try
    End Function

    Private Function LoadIrregularLineNode(ByVal irrLineNode As XmlNode) As DrawingElement
        Try

            ' create the drawing element
            Dim de1 As DrawingElement = New DrawingElement()
            de1.DrawElementType = DrawingElement.ElementType.Linestring

            Return de1

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function LoadChainNode(ByVal chainNode As XmlNode) As DrawingElement
        Try

            ' create the drawing element
            Dim de1 As DrawingElement = New DrawingElement()
            de1.DrawElementType = DrawingElement.ElementType.Linestring

            Return de1

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region "Alignment Functions"

    ''' <summary>
    ''' Loads all alignments into the tree node structure, does not need to clear old data
    ''' </summary>
    ''' <remarks>Example data source: /dsrvw:LandXML/dsrvw:Alignments/dsrvw:Alignment</remarks>
    Private Sub LoadAllAlignmentGroups(ByRef current As XmlNode, ByVal rootTreeNode As TreeNode)
        ' One tree node per Alignments group, filled by LoadAllAlignments.
        Try

            '----------------------------------------------
            ' Create the Alignments node
            Dim alignGroup As New TreeNode(current.Name, 0, 0)
            alignGroup.Checked = True

            LoadAllAlignments(alignGroup, current)

            ' add to the root
            rootTreeNode.Nodes.Add(alignGroup)


        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

        End Try


    End Sub

    ''' <summary>
    ''' For each Alignment it registers a profile list in Alignments, loads the first Profile, and
    ''' adds a section holder to TreeViewSections with a cloned hidden holder. It then loads the
    ''' first CrossSects and finally draws the horizontal CoordGeom in the plan view.
    ''' </summary>
    Private Sub LoadAllAlignments(ByRef oTreeNode As TreeNode, ByRef xmlNode As XmlNode)
        ' Reset per group, so the first ProfAlign of these alignments uses style "ProfAlign1".
        iColorIndex = 1
        For Each a As XmlNode In xmlNode.SelectNodes(".//lx:Alignment", nsmgr)

            Dim name As String = "Alignment"
            Dim attr As XmlNode = Nothing
            attr = a.Attributes.GetNamedItem("name")

            If attr IsNot Nothing Then name = attr.Value

            ' Get the coordinate geometry for 1 Alignment
            Dim xmlCoordGeom As XmlNode = a.SelectSingleNode(".//lx:CoordGeom", nsmgr)


            ' Get prof and cross sect
            Dim xmlProfiles As XmlNodeList = a.SelectNodes("lx:Profile", nsmgr)
            ' "lx:Profile" and "lx:CrossSects" have no "./" or "//", so they match direct children
            ' of the alignment only.
            Dim xmlCrossSects As XmlNodeList = a.SelectNodes("lx:CrossSects", nsmgr)


            ' Dictionary entry will store the profile list name (key) begin and end station to long distance coordinate of alignment in this plan view, and waypoints to the parent treeview node that created it

            Dim ProfileList As New List(Of DictionaryEntry)
            ' The list is stored in Alignments before LoadProfiles fills it. The entry refers to
            ' the same list, so it sees the profiles loaded next.
            Dim dProfList As New DictionaryEntry(name, ProfileList)
            Alignments.Add(dProfList)

            ' Load profile
            LoadProfiles(xmlProfiles, ProfileList, name)

            ' create profile holder in profile tree view....displayed treenodes
            Dim nodeSectionExpandedState As New TreeNode(name, 0, 0)

            ' Add the section list node
            frmMain.TreeViewSections.Nodes.Add(nodeSectionExpandedState)


            ' create profile holder in profile tree view....hiddem treenodes
            Dim treeNodeSectionHidden As TreeNode = CType(nodeSectionExpandedState.Clone, TreeNode)
            Dim pList As New List(Of TreeNode)

            ' Add the nodes list
            frmMain.TreeViewSectionProfilesHidden.Nodes.Clear()
            ' Both section-profile trees are cleared for each alignment, so after the loop only
            ' the last alignment's hidden holder remains in the hidden tree.
            frmMain.TreeViewSectionProfiles.Nodes.Clear()
            frmMain.TreeViewSectionProfilesHidden.Nodes.Add(treeNodeSectionHidden)

            For Each pe As DictionaryEntry In ProfileList
                ' Each profile entry becomes a hidden child. Its Key is the ProfAlign or ProfSurf
                ' name, and its Tag is the SortedList of that profile's elements keyed by
                ' profile-view index.
                Dim tn As TreeNode = treeNodeSectionHidden.Nodes.Add(pe.Key)
                tn.Tag = pe.Value
            Next

            ' first lets load the Cross sections
            LoadCrossSectionGroup(xmlCrossSects, nodeSectionExpandedState, treeNodeSectionHidden)

            ' Now create the main coordinate geometry treenode
            Dim pDrawObj As DrawObject
            Dim newOb As New DrawObject
            newOb.Name = name

            ' The style is the element name, such as "Alignment", rather than a Styles value.
            newOb.GeomType = a.Name

            pDrawObj = newOb
            ' Load the coordinate geometry
            LoadCoordGeometryElement(xmlCoordGeom, pDrawObj)


            ' The alignment's geometry is drawn last, after its profiles and sections.
            Dim ci As Integer = frmMain.GraphicsPlanePlanView.AddDrawingObject(pDrawObj)

            ' Add the main treenode
            Dim nodeCoordGeomAlignment As New TreeNode(name, 0, 0)
            nodeCoordGeomAlignment.Checked = True
            nodeCoordGeomAlignment.Tag = New DictionaryEntry(ci, Nothing)
            oTreeNode.Nodes.Add(nodeCoordGeomAlignment)


        Next
    End Sub

    ''' <summary>
    ''' Only the first CrossSects element is loaded. Item(0) returns Nothing for an empty list, so
    ''' alignments without sections are skipped.
    ''' </summary>
    Private Sub LoadCrossSectionGroup(ByVal oCrossSections As XmlNodeList, ByVal tn As TreeNode, ByVal tnp As TreeNode)
        ' Load the first cross sections element in the list
        If oCrossSections.Item(0) IsNot Nothing Then
            LoadCrossSections(oCrossSections.Item(0), tn, tnp)

        End If
    End Sub

    ''' <summary>
    ''' Adds a CrossSects node and one child per station. Each station's Tag Key collects the
    ''' station and the section-view indices of its surfaces, separated by spaces. Example: sta 150
    ''' with two surfaces added at indices 3 and 4 gives "150 3 4 ". The Tag Value is the hidden
    ''' profile holder.
    ''' </summary>
    Private Sub LoadCrossSections(ByVal oCrossSections As XmlNode, ByVal parent As TreeNode, ByVal tnp As TreeNode)
        If oCrossSections.NodeType = XmlNodeType.Element Then

            Dim attr As XmlNode

            ' Create base cross sections node if it doesn't exist
            Dim elemName As String = oCrossSections.Name
            attr = oCrossSections.Attributes.GetNamedItem("name")
            If attr IsNot Nothing Then
                elemName = attr.InnerText
            End If

            Dim tNCrossSection As TreeNode = New TreeNode(elemName)
            parent.Nodes.Add(tNCrossSection)

            Dim xlist As XmlNodeList = oCrossSections.ChildNodes

            For Each section As XmlNode In oCrossSections.ChildNodes
                ' Comments and other non-element children are skipped at station level and,
                ' further down, at surface level.
                If section.NodeType <> XmlNodeType.Element Then Continue For
                Dim sectionName As String = section.Name

                attr = section.Attributes.GetNamedItem("name")
                If attr IsNot Nothing Then
                    sectionName = attr.InnerText
                End If

                Dim attsta As XmlNode = section.Attributes.GetNamedItem("sta")
                Dim sta As Double = 0.0
                If attsta IsNot Nothing Then
                    ' Without a name attribute the label is "Sta. " followed by the raw sta text.
                    ' A station without sta uses 0.
                    sta = ConvertStringToDouble(attsta.InnerText)
                    If attr Is Nothing Then
                        sectionName = "Sta. " & attsta.InnerText
                    End If

                End If

                Dim tnSections As TreeNode = New TreeNode(sectionName)

                ' Multiple stations per cross section are allowed and treated as one station alignment
                tnSections.Tag = New DictionaryEntry(sta.ToString & " ", Nothing)
                ' The station node is added before its surfaces, and its Tag is updated in place
                ' as each surface is drawn.
                tNCrossSection.Nodes.Add(tnSections)

                ' Reset per station, so the first surface of a station does not connect to the
                ' previous station's last point.
                LastPoint = Nothing

                For Each surfaces As XmlNode In section.ChildNodes
                    If surfaces.NodeType <> XmlNodeType.Element Then Continue For
                    Dim surfaceName As String = surfaces.Name

                    attr = surfaces.Attributes.GetNamedItem("name")
                    If attr IsNot Nothing Then
                        surfaceName = attr.InnerText
                    End If

                    ' CrossSectSurf is drawn from its first PntList2D. DesignCrossSectSurfs groups
                    ' several design surfaces into one object. A single DesignCrossSectSurf is
                    ' drawn directly. Other children are ignored.
                    If surfaces.Name.CompareTo("CrossSectSurf") = 0 Then
                        ' Create the draw object
                        Dim crossDraw As New DrawObject
                        crossDraw.Show = True
                        crossDraw.GeomType = Styles.CrossSection.ToString

                        LoadCrossSection(surfaces, crossDraw)

                        ' Add cross section to the section plan view
                        Dim graphObj As Integer = frmMain.GraphicsPlaneSectionView.AddDrawingObject(crossDraw)

                        ' Add the graphics object number to the tag
                        Dim newTag As DictionaryEntry = CType(tnSections.Tag, DictionaryEntry)
                        ' DictionaryEntry is a structure, so the Tag is copied, changed and
                        ' written back. Changing newTag alone would leave the node's Tag
                        ' unchanged.
                        newTag.Key &= graphObj.ToString & " "
                        ' Value points to the hidden holder that carries this alignment's profile
                        ' entries.
                        newTag.Value = tnp


                        tnSections.Tag = newTag

                    ElseIf surfaces.Name.CompareTo("DesignCrossSectSurfs") = 0 Then

                        ' Create the draw object
                        Dim crossDraw As New DrawObject
                        crossDraw.Show = True
                        crossDraw.GeomType = Styles.CrossSectionDesign.ToString


                        ' Every child is passed on. LoadDesignCrossSectionSurface ignores anything
                        ' not named DesignCrossSectSurf.
                        For Each pnts As XmlNode In surfaces.ChildNodes
                            LoadDesignCrossSectionSurface(pnts, crossDraw)
                        Next

                        ' Add cross section to the section plan view
                        Dim graphObj As Integer = frmMain.GraphicsPlaneSectionView.AddDrawingObject(crossDraw)

                        ' Add the graphics object number to the tag
                        Dim newTag As DictionaryEntry = CType(tnSections.Tag, DictionaryEntry)
                        newTag.Key &= graphObj.ToString & " "
                        newTag.Value = tnp
                        tnSections.Tag = newTag


                    ElseIf surfaces.Name.CompareTo("DesignCrossSectSurf") = 0 Then

                        ' Create the draw object
                        Dim crossDraw As New DrawObject
                        crossDraw.Show = True
                        crossDraw.GeomType = Styles.CrossSectionDesign.ToString

                        LoadDesignCrossSectionSurface(surfaces, crossDraw)


                        ' Add cross section to the section plan view
                        Dim graphObj As Integer = frmMain.GraphicsPlaneSectionView.AddDrawingObject(crossDraw)

                        ' Add the graphics object number to the tag
                        Dim newTag As DictionaryEntry = CType(tnSections.Tag, DictionaryEntry)
                        newTag.Key &= graphObj.ToString & " "
                        newTag.Value = tnp
                        tnSections.Tag = newTag

                    End If


                Next
            Next

            ' Expand cross sections node
            tNCrossSection = frmMain.TreeViewSections.Nodes(0)
            tNCrossSection.ExpandAll()
        End If
    End Sub

    ''' <summary>
    ''' Draws only the first PntList2D of a CrossSectSurf, as a polyline of offset/elevation pairs
    ''' taken in file order. Lists holding a single pair continue from LastPoint, so the pieces of
    ''' one station join.
    ''' </summary>
    Private Sub LoadCrossSection(ByVal _xsection As XmlNode, ByRef drwObj As DrawObject)

        For Each pnts As XmlNode In _xsection.ChildNodes

            If pnts.Name.CompareTo("PntList2D") = 0 Then
                Try
                    ' Split the list of points.
                    Dim plist As New List(Of DrawPoint)
                    Dim vals() As String = Trim(pnts.InnerText).Split(" ")

                    ' A one-pair list adds the previous point first, so that single point still
                    ' forms a segment.
                    If vals.Count = 2 And LastPoint IsNot Nothing Then

                        plist.Add(LastPoint)
                    End If


                    ' An odd token count makes vals(i + 1) throw. The Catch then skips the segment
                    ' loop, so nothing from this list is drawn. Example: "0 10 5 11" gives points
                    ' (0, 10) and (5, 11) and one line.
                    For i As Integer = 0 To vals.Length - 1 Step 2
                        Dim pt As New DrawPoint(CDbl(vals(i)), CDbl(vals(i + 1)))
                        pt.PointName = "SPT"
                        pt.PType = DrawPoint.PointType.P
                        plist.Add(pt)
                        ' Updated for every point, so the last pair of this list becomes the join
                        ' point for the next one.
                        LastPoint = pt

                    Next

                    ' create segment between points in surface
                    For i As Integer = 0 To plist.Count - 2

                        Dim de1 As DrawingElement = New DrawingElement()
                        With de1
                            .DrawElementType = DrawingElement.ElementType.Line
                            .StartPoint = plist(i)
                            .EndPoint = plist(i + 1)
                        End With

                        drwObj.AddDrawElement(de1)
                    Next
                    plist.Clear()

                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
                End Try
                ' Leaves after the first PntList2D whether or not it parsed.
                Exit For
            End If

        Next
    End Sub

    ''' <summary>
    ''' Builds one polyline, closed if required, from CrossSectPnt children. Each child is either an
    ''' offset/elevation pair or a slope/distance step from the last anchor point. lastp is Static,
    ''' so it keeps its value across every call for the life of the program, including across
    ''' stations and files.
    ''' </summary>
    Private Sub LoadDesignCrossSectionSurface(ByVal _xmlSNode As XmlNode, ByRef drwObj As DrawObject)

        Static lastp As DrawPoint = Nothing

        If _xmlSNode.Name.CompareTo("DesignCrossSectSurf") = 0 Then

            ' Get attributes for the surface
            Dim attrName As XmlNode = _xmlSNode.Attributes.GetNamedItem("name")
            Dim plist As New List(Of DrawPoint)
            Dim attrBoundary As XmlNode


            ' Only the exact text "true" closes the outline, because CompareTo is case-sensitive.
            Dim bClosed As Boolean = False
            attrBoundary = _xmlSNode.Attributes.GetNamedItem("closedVolume")
            If attrBoundary IsNot Nothing Then
                If attrBoundary.InnerText.CompareTo("true") = 0 Then
                    bClosed = True
                End If
            End If


            ' get the points in the list
            For Each pntl As XmlNode In _xmlSNode.ChildNodes
                Try
                    ' Each child is handled in its own Try, so one bad point is logged and the
                    ' rest of the surface is still drawn.
                    Dim dataFormat As XmlNode = pntl.Attributes.GetNamedItem("dataFormat")
                    Dim attrConnectionType As XmlNode = pntl.Attributes.GetNamedItem("connectionType")

                    Dim bounded As Boolean = False
                    If attrConnectionType IsNot Nothing Then
                        Dim connectionType As String = attrConnectionType.InnerText
                        ' "outer" points become the anchor from which later Slope Distance steps
                        ' are measured.
                        If connectionType.CompareTo("outer") = 0 Then
                            bounded = True

                        End If
                    End If

                    Dim sdataFormat As String
                    If dataFormat Is Nothing Then
                        ' A missing dataFormat is treated as an offset/elevation pair.
                        sdataFormat = "Offset Elevation"
                    Else
                        sdataFormat = dataFormat.InnerText
                    End If


                    If sdataFormat.CompareTo("Offset Elevation") = 0 Then
                        ' this format has the data listed as x y
                        Dim vals() As String = Trim(pntl.InnerText).Split(" ")

                        ' Only the first two tokens are read. Fewer than two throws and is logged.
                        Dim pt As New DrawPoint(CDbl(vals(0)), CDbl(vals(1)))
                        pt.PointName = "SPT"
                        pt.PType = DrawPoint.PointType.P
                        plist.Add(pt)

                        ' Set the last point
                        If bounded Then
                            ' In this format lastp moves only for "outer" points. Other points do
                            ' not become the anchor.
                            lastp = New DrawPoint(pt.XCoordinate, pt.YCoordinate)
                        End If

                    ElseIf sdataFormat.CompareTo("Slope Distance") = 0 Then
                        ' The slope distance pair starts at the last point of the previous set

                        ' handle first sd pair
                        Dim pt As New DrawPoint
                        ' The anchor is added first so the computed step has a start point. If no
                        ' anchor was ever set, reading lastp throws and the pair is skipped.
                        pt.PointName = "SPT"
                        pt.PType = DrawPoint.PointType.P

                        ' add the starting point to the list
                        pt.XCoordinate = lastp.XCoordinate
                        pt.YCoordinate = lastp.YCoordinate
                        plist.Add(pt)

                        ' get slope and distance
                        pt = New DrawPoint
                        Dim vals() As String = Trim(pntl.InnerText).Split(" ")
                        ' The first value is a percent grade. Example: anchor (5, 100) with "-2
                        ' 10" gives slope -0.02 and the point (15, 99.8). With distance -10 it
                        ' gives (-5, 99.8), because the elevation change uses the absolute
                        ' distance.
                        Dim slope As Double = CDbl(vals(0)) / 100
                        Dim dis As Double = CDbl(vals(1))

                        pt.PointName = "SPT"
                        pt.PType = DrawPoint.PointType.P

                        ' Compute new point
                        pt.XCoordinate = lastp.XCoordinate
                        pt.YCoordinate = lastp.YCoordinate
                        pt.XCoordinate += dis
                        pt.YCoordinate += Math.Abs(dis) * slope
                        plist.Add(pt)

                        ' Set the last point
                        lastp = New DrawPoint(pt.XCoordinate, pt.YCoordinate)

                    Else
                        ' An unknown format is logged as a warning and adds no points.
                        WriteLog("Warning in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: Unknown CrossSectPnt data format - """ & sdataFormat & """.", True)

                    End If

                Catch ex As Exception
                    WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

                End Try
            Next

            ' Segments join consecutive points in list order. Each segment gets new DrawPoint
            ' copies of the coordinates.
            Try
                ' create segment between points in surface
                For i As Integer = 0 To plist.Count - 2

                    Dim p1 As DrawPoint = New DrawPoint(plist(i).XCoordinate, plist(i).YCoordinate)
                    Dim p2 As DrawPoint = New DrawPoint(plist(i + 1).XCoordinate, plist(i + 1).YCoordinate)
                    Dim de1 As DrawingElement = New DrawingElement()
                    With de1
                        .DrawElementType = DrawingElement.ElementType.Line
                        .StartPoint = p1
                        .EndPoint = p2
                    End With

                    drwObj.AddDrawElement(de1)
                Next

                ' The closing segment joins the last point to the first. An empty list makes the
                ' index negative; the resulting exception is caught and logged.
                If bClosed Then
                    Dim pP As New DrawPoint(plist(plist.Count - 1).XCoordinate, plist(plist.Count - 1).YCoordinate)
                    Dim pF As New DrawPoint(plist(0).XCoordinate, plist(0).YCoordinate)

                    Dim de1 As DrawingElement = New DrawingElement()
                    With de1
                        .DrawElementType = DrawingElement.ElementType.Line
                        .StartPoint = plist(plist.Count - 1)
                        .EndPoint = plist(0)
                    End With

                    drwObj.AddDrawElement(de1)

                End If
            Catch ex As Exception
                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)

            End Try
            plist.Clear()
        End If


    End Sub

    ''' <summary>
    ''' Only the first Profile of the alignment is loaded.
    ''' </summary>
    Private Sub LoadProfiles(ByVal oProfiles As XmlNodeList, ByVal profileList As List(Of DictionaryEntry), ByVal AlignmentName As String)

        ' Load the first profile in the list
        If Not (oProfiles.Item(0) Is Nothing) Then
            LoadProfile(oProfiles.Item(0), profileList, AlignmentName)
        End If
    End Sub

    ''' <summary>
    ''' Creates the profile tree node and loads each ProfAlign or ProfSurf child in order, adding
    ''' each returned entry to profileList. Example labels: no name attribute, element "Profile" and
    ''' alignment "CL" give "Profile - CL". A blank name also gives "Profile - CL".
    ''' </summary>
    Private Sub LoadProfile(ByVal oProfile As XmlNode, ByVal profileList As List(Of DictionaryEntry), ByVal AlignmentName As String)


        If oProfile.NodeType = XmlNodeType.Element Then

            ' Create base profile node
            Dim xlist As XmlNodeList = oProfile.ChildNodes
            Dim attr As XmlNode = oProfile.Attributes.GetNamedItem("name")
            Dim elemName As String = oProfile.Name & " - " & AlignmentName
            If attr IsNot Nothing Then
                elemName = attr.Value
                If Trim(elemName) = "" Then elemName = "Profile - " & AlignmentName
            End If
            Dim tNProfiles As TreeNode = New TreeNode(elemName, 0, 0)
            tNProfiles.Checked = True


            For i As Integer = 0 To xlist.Count - 1
                Dim p As XmlNode = xlist.Item(i)
                Dim pName As String = p.Name

                ' Other children of the profile are ignored. The comparison is case-sensitive and
                ' matches unprefixed names only.
                If pName.CompareTo("ProfAlign") = 0 Then
                    Dim x As DictionaryEntry = LoadProfileAlign(p, tNProfiles)
                    profileList.Add(x)

                ElseIf pName.CompareTo("ProfSurf") = 0 Then
                    Dim x As DictionaryEntry = LoadProfileSurf(p, tNProfiles)
                    profileList.Add(x)

                End If

            Next

            ' The profile node goes to TreeViewProfiles. The entries go to the caller's list, and
            ' LoadAllAlignments mirrors that list in the hidden section tree.
            frmMain.TreeViewProfiles.Nodes.Add(tNProfiles)
        End If
    End Sub

    ''' <summary>
    ''' Processes profAlign data and loads the surface information into the treenode and then draws the info to the profile plan view
    ''' </summary>
    ''' <param name="profAlign">Current node to be processed</param>
    ''' <param name="profTreeNode">Profile tree node in view that the profile data will be assigned to</param>
    Private Function LoadProfileAlign(ByVal profAlign As XmlNode, ByRef profTreeNode As TreeNode) As DictionaryEntry
        ' Walks the ProfAlign children in order. PVI makes tangents, ParaCurve and UnsymParaCurve
        ' make sampled parabolas, and CircCurve makes arcs. lastPVI always holds the end of the
        ' previous piece. Each piece is added to the profile view, gets a tree node, and goes into
        ' eleData keyed by its profile-view index.
        Dim result As New DictionaryEntry

        Try

            Dim xmlPntList As XmlNodeList = profAlign.ChildNodes

            Dim attr As XmlNode = profAlign.Attributes.GetNamedItem("name")
            Dim elemName As String = "ProfAlign"
            If attr IsNot Nothing Then
                elemName = attr.InnerText
            End If

            ' Clear our temporary array
            Dim eleData As New SortedList
            ' result is set before any node copies it. Value is a reference to eleData, so every
            ' copied Tag sees the elements added later.
            result.Value = eleData
            result.Key = elemName

            Dim lastPVI As DrawPoint = Nothing
            ' Add the rest of the point list
            Dim tnProfAlign As New TreeNode(elemName, 0, 0)
            tnProfAlign.Checked = True
            tnProfAlign.Tag = New DictionaryEntry(Nothing, result)
            profTreeNode.Nodes.Add(tnProfAlign)


            ' Cleared for each ProfAlign. Nothing in this method fills it again.
            frmMain.ListViewComponentData.Items.Clear()

            ' Create the graphics background for the segments 


            For Each n As XmlNode In xmlPntList

                ' Replaced before use in each Case. Children that match no Case create an object
                ' that is never added.
                Dim dobj As New DrawObject

                ' Kept as the label for parabolic curve nodes.
                Dim s As String = n.Name

                ' Under Option Compare Text this Select Case ignores case. Names with a prefix
                ' match no Case.
                Select Case n.Name

                    Case "PVI"
                        ' initialize start point and look for rest
                        If lastPVI Is Nothing Then
                            ' The first PVI only sets the starting point. Nothing is drawn until a
                            ' second point or a curve arrives.
                            lastPVI = GetSectionPoint(n.InnerText)
                            lastPVI.PType = DrawPoint.PointType.PVI
                            lastPVI.PointName = "PVI"

                        Else
                            Dim ppi As DrawPoint = GetSectionPoint(n.InnerText)
                            ppi.PType = DrawPoint.PointType.PVI
                            ppi.PointName = "PVI"

                            ' Draw line segments and find design grade
                            Dim dobjRef As Integer

                            ' A tangent from the previous end point to this PVI.
                            dobj = New DrawObject
                            dobj.Show = True
                            dobj.GeomType = "ProfAlign" & iColorIndex.ToString

                            Dim de As DrawingElement = New DrawingElement()
                            With de
                                .DrawElementType = DrawingElement.ElementType.Line
                                .StartPoint = lastPVI
                                .EndPoint = ppi
                            End With
                            ' Keeps the tangent's end points as the element data stored in
                            ' eleData.
                            Dim cld As New classLineData(de.StartPoint, de.EndPoint)
                            dobj.AddDrawElement(de)

                            ' Draw design line
                            Dim GradeLine As Integer = DrawProfLineDesign(lastPVI, ppi)


                            ' The design triangle was added before this tangent, so its index is
                            ' the lower one. Example: DrawProfLineDesign returns 11, the tangent
                            ' is added as 12, and the Tag Key becomes "12 11".
                            If dobj.hasElements Then
                                dobjRef = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)
                                ' add graphic item to treenode Tag DictionaryEntry without the components
                                Dim sRef As String = dobjRef.ToString
                                If GradeLine > -1 Then sRef &= " " & GradeLine.ToString
                                Dim tn As New TreeNode("Line", 0, 0)
                                tn.Checked = True
                                tn.Tag = New DictionaryEntry(sRef, result)


                                tnProfAlign.Nodes.Add(tn)
                                eleData.Add(dobjRef, cld)
                            End If


                            ' set next start point
                            lastPVI = New DrawPoint("PVI", ppi.XCoordinate, ppi.YCoordinate)
                            ' The new start is a separate point with the same coordinates as this
                            ' PVI.
                            lastPVI.PType = DrawPoint.PointType.PVI

                        End If


                        ' Get all drawing elements and their associated properties, store in drawObject
                    Case "ParaCurve", "UnsymParaCurve"
                        ' A curve carries its own VPI. The incoming tangent is drawn up to the
                        ' curve's start, and the outgoing grade comes from the next sibling.
                        Dim cd As New classCurveData

                        If n.Name = "ParaCurve" Then
                            cd.Type = classCurveData.CurveType.SymParabolic
                        Else
                            cd.Type = classCurveData.CurveType.UnsymParabolic
                        End If
                        Dim len As XmlNode = n.Attributes.GetNamedItem("length")

                        ' A length attribute sets Length. Otherwise both lengthIn and lengthOut
                        ' are needed, or the curve is logged and skipped with lastPVI unchanged.
                        If len IsNot Nothing Then
                            cd.Length = ConvertStringToDouble(len.InnerText)
                        Else
                            ' check if there is a LengthIn and LengthOut attribute
                            Dim lin As XmlNode = Nothing
                            Dim lout As XmlNode = Nothing

                            lin = n.Attributes.GetNamedItem("lengthIn")
                            lout = n.Attributes.GetNamedItem("lengthOut")
                            If lin IsNot Nothing AndAlso lout IsNot Nothing Then
                                cd.LengthIn = ConvertStringToDouble(lin.InnerText)
                                cd.LengthOut = ConvertStringToDouble(lout.InnerText)
                            Else
                                WriteLog("Error defining length of Profile Curve, skipped.", True)
                                Continue For
                            End If

                        End If

                        Dim vpi As DrawPoint = GetSectionPoint(n.InnerText)
                        cd.VPISta = vpi.XCoordinate
                        cd.VPIEle = vpi.YCoordinate

                        ' Lets calculate the grade in for the curve
                        cd.GradeIn = (vpi.YCoordinate - lastPVI.YCoordinate) / (vpi.XCoordinate - lastPVI.XCoordinate)
                        Dim elevPt As Double = vpi.YCoordinate - (cd.LengthIn * cd.GradeIn)

                        ' Lets get the beginning of the vertical parabolic curve
                        Dim vpc As DrawPoint = New DrawPoint("PVI", vpi.XCoordinate - cd.LengthIn, elevPt)
                        cd.VPCSta = vpc.XCoordinate
                        cd.VPCEle = vpc.YCoordinate


                        dobj = New DrawObject
                        dobj.Show = True
                        dobj.GeomType = "ProfAlign" & iColorIndex.ToString

                        ' The tangent runs up to the VPC, not to the VPI.
                        Dim de As DrawingElement = New DrawingElement()
                        With de
                            .DrawElementType = DrawingElement.ElementType.Line
                            .StartPoint = lastPVI
                            .EndPoint = vpc
                        End With

                        Dim cld As New classLineData(de.StartPoint, de.EndPoint)
                        dobj.AddDrawElement(de)

                        Dim dobjRef As Integer
                        ' Draw design line
                        Dim GradeLine As Integer = DrawProfLineDesign(de.StartPoint, de.EndPoint)

                        If dobj.hasElements Then
                            dobjRef = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)
                            ' add graphic item to treenode Tag DictionaryEntry without the components

                            Dim sRef As String = dobjRef.ToString
                            If GradeLine > -1 Then sRef &= " " & GradeLine.ToString
                            Dim tn As New TreeNode("Line", 0, 0)
                            tn.Checked = True
                            tn.Tag = New DictionaryEntry(sRef, result)


                            tnProfAlign.Nodes.Add(tn)
                            eleData.Add(dobjRef, cld)

                        End If

                        ' Lets get the end of the vertical parabolic curve
                        Dim vpt As DrawPoint = GetSectionPoint(getNextSibling(n).InnerText)
                        ' The following sibling, ignoring comments, supplies the point that sets
                        ' the grade out. Example: VPI (200, 52) and next point (300, 49) give
                        ' -0.03. With LengthOut 40 the VPT is at (240, 50.8).
                        cd.GradeOut = (vpt.YCoordinate - vpi.YCoordinate) / (vpt.XCoordinate - vpi.XCoordinate)


                        elevPt = vpi.YCoordinate + (cd.LengthOut * cd.GradeOut)
                        Dim vpte As New DrawPoint("PVI", vpi.XCoordinate + cd.LengthOut, elevPt)
                        cd.VPTSta = vpte.XCoordinate
                        cd.VPTEle = vpte.YCoordinate

                        ' Draw design line
                        GradeLine = DrawParaCurveDesign(vpc, vpte, vpi)

                        ' A new object holds the sampled curve, separate from the incoming tangent
                        ' already added.
                        dobj = New DrawObject
                        dobj.Show = True
                        dobj.GeomType = "ProfAlign" & iColorIndex.ToString
                        ' Draw vertical curve
                        de.AddDrawPoint(vpc) ' add start point as first draw element point for parabolic curve....other intermediaite points will be points in the list

                        ' The curve is drawn as 1000 short lines. Example: VPC station 160 and VPT
                        ' station 240 give a step of 0.08.
                        Dim numSegments As Integer = 1000

                        Dim xIncrement As Double = (vpte.XCoordinate - vpc.XCoordinate) / numSegments

                        ' Both end points of each short line are evaluated, so consecutive lines
                        ' meet at the same sampled elevation.
                        For i As Integer = 0 To numSegments - 1

                            ' create drawing element
                            de = New DrawingElement()
                            de.DrawElementType = DrawingElement.ElementType.Line

                            Dim x As Double = vpc.XCoordinate + (i * xIncrement)
                            Dim y As Double = 0.0
                            If cd.Type = classCurveData.CurveType.SymParabolic Then
                                y = getSymParabolicCurveElevation(x, cd)
                            ElseIf cd.Type = classCurveData.CurveType.UnsymParabolic Then
                                y = getUnsymParabolicCurveElevation(x, cd)
                            End If
                            ' add first point
                            de.StartPoint = New DrawPoint(x, y)


                            x = vpc.XCoordinate + ((i + 1) * xIncrement)
                            If cd.Type = classCurveData.CurveType.SymParabolic Then
                                y = getSymParabolicCurveElevation(x, cd)
                            ElseIf cd.Type = classCurveData.CurveType.UnsymParabolic Then
                                y = getUnsymParabolicCurveElevation(x, cd)
                            End If
                            ' add end point
                            de.EndPoint = New DrawPoint(x, y)
                            dobj.AddDrawElement(de)

                        Next

                        If dobj.hasElements Then
                            dobjRef = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)

                            ' add graphic item to treenode Tag DictionaryEntry without the components 

                            Dim sRef As String = dobjRef.ToString
                            If GradeLine > -1 Then sRef &= " " & GradeLine.ToString
                            ' The node is labelled with the element name, "ParaCurve" or
                            ' "UnsymParaCurve".
                            Dim tn As New TreeNode(s, 0, 0)
                            tn.Checked = True
                            tn.Tag = New DictionaryEntry(sRef, result)

                            tnProfAlign.Nodes.Add(tn)

                            ' The curve data is stored under the curve object's index, alongside
                            ' the tangents' line data.
                            eleData.Add(dobjRef, cd)

                        End If

                        ' The next tangent starts at the VPT, so the part of the curve past the
                        ' VPI is not drawn again.
                        lastPVI = New DrawPoint("PVI", vpte.XCoordinate, vpte.YCoordinate)
                        lastPVI.PType = DrawPoint.PointType.PVI


                    ' Grades are turned into angles here, and the arc is fitted between the two
                    ' tangents using the given radius.
                    Case "CircCurve"
                        Dim cd As New classCurveData
                        cd.Type = classCurveData.CurveType.Circular

                        Dim vpi As DrawPoint = GetSectionPoint(n.InnerText)
                        cd.VPISta = vpi.XCoordinate
                        cd.VPIEle = vpi.YCoordinate

                        Try
                            ' A missing length or radius throws, so the curve is logged and
                            ' skipped.
                            cd.Length = ConvertStringToDouble(n.Attributes.GetNamedItem("length").InnerText)
                            cd.Radius = ConvertStringToDouble(n.Attributes.GetNamedItem("radius").InnerText)

                        Catch ex As Exception
                            WriteLog("Error defining length and/or radius of Profile Circular Curve, skipped.", True)
                            Continue For
                        End Try

                        ' get the next verical point on the profile
                        Dim nextl As DrawPoint = GetSectionPoint(getNextSibling(n).InnerText)
                        ' Calculate the grade in and out to compare
                        cd.GradeIn = Math.Atan((vpi.YCoordinate - lastPVI.YCoordinate) / (vpi.XCoordinate - lastPVI.XCoordinate))
                        ' Atan turns each grade into an angle in radians. Example: a grade of 0.02
                        ' gives about 0.02 rad.
                        cd.GradeOut = Math.Atan((nextl.YCoordinate - vpi.YCoordinate) / (nextl.XCoordinate - vpi.XCoordinate))

                        ' Tangent length is R·tan(|Δ|/2). Example: R = 1000 with angles 0.03 and
                        ' -0.01 gives Δ = 0.04 and about 20.0.
                        Dim a As Double = cd.Radius * Math.Tan(Math.Abs(cd.GradeIn - cd.GradeOut) / 2)
                        ' define the curve direction
                        Dim cw As Boolean = True


                        ' With a rising grade in, the arc is counterclockwise only when the grade
                        ' out is positive and steeper. With a falling grade in, it is clockwise
                        ' only when the grade out is negative and steeper. Example: 0.01 then 0.03
                        ' gives CCW, and 0.03 then -0.01 gives CW.
                        If cd.GradeIn >= 0 Then
                            ' Grade in positive
                            If cd.GradeOut > 0.0 And cd.GradeOut > cd.GradeIn Then
                                ' CCW curve
                                cw = False
                            Else
                                ' CW curve
                                cw = True
                            End If
                        Else
                            ' grade in negative
                            If cd.GradeOut < 0.0 And cd.GradeOut < cd.GradeIn Then
                                ' CW curve
                                cw = True
                            Else
                                ' CCW curve
                                cw = False
                            End If
                        End If

                        ' The BVC lies a distance a back along the incoming direction from the
                        ' VPI.
                        Dim x1 As Double = Math.Cos(cd.GradeIn) * a
                        Dim y1 As Double = Math.Sin(cd.GradeIn) * a
                        Dim bvc As New DrawPoint("PVI", vpi.XCoordinate - x1, vpi.YCoordinate - y1)
                        cd.VPCSta = bvc.XCoordinate
                        cd.VPCEle = bvc.YCoordinate

                        x1 = Math.Cos(cd.GradeOut) * a
                        y1 = Math.Sin(cd.GradeOut) * a
                        ' The EVC lies a distance a forward along the outgoing direction.
                        Dim evc As New DrawPoint("PVI", vpi.XCoordinate + x1, vpi.YCoordinate + y1)
                        cd.VPTSta = evc.XCoordinate
                        cd.VPTEle = evc.YCoordinate

                        ' The returned index is held as text here and turned back into a number
                        ' with CDbl when the Tag is built.
                        Dim grline As String = DrawCurveDesign(bvc, evc, Nothing, vpi)


                        ' Create object to start drawing
                        dobj = New DrawObject
                        dobj.Show = True
                        dobj.GeomType = "ProfAlign" & iColorIndex.ToString

                        ' Draw vertical curve
                        Dim de As DrawingElement = New DrawingElement()
                        With de
                            .DrawElementType = DrawingElement.ElementType.Arc
                            .StartPoint = bvc
                            ' The arc is defined by its end points, radius and direction, without
                            ' a center point.
                            .CenterPoint = Nothing
                            .EndPoint = evc
                            .Radius = cd.Radius
                            .IsCW = cw
                        End With

                        dobj.AddDrawElement(de)

                        If dobj.hasElements Then
                            Dim dobjRef As Integer = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)

                            ' add graphic item to treenode Tag DictionaryEntry without the components 

                            Dim sRef As String = dobjRef.ToString
                            If CDbl(grline) > -1 Then sRef &= " " & grline.ToString
                            ' The node is labelled with the ProfAlign name rather than
                            ' "CircCurve".
                            Dim tn As New TreeNode(elemName, 0, 0)
                            tn.Checked = True
                            tn.Tag = New DictionaryEntry(sRef, result)
                            tnProfAlign.Nodes.Add(tn)

                            eleData.Add(dobjRef, cd)

                        End If

                        ' The next tangent starts at the EVC.
                        lastPVI = New DrawPoint("PVI", evc.XCoordinate, evc.YCoordinate)
                        lastPVI.PType = DrawPoint.PointType.PVI

                    Case Else
                End Select

                ' Loop through list number iColorIndex until 7 then reset to 1
                ' Syntax is ProfAlignn, n=1 thru 7
            Next

        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
        End Try

        ' increment color index
        iColorIndex += 1
        If iColorIndex > 7 Then iColorIndex = 1
        Return result
    End Function


    ''' <summary>
    ''' Adds a hidden right triangle under a tangent to the profile view and returns its index, or
    ''' -1. The corner takes the station of the higher end and the elevation of the lower end.
    ''' Example: (100, 50) to (200, 52) puts the corner at (200, 50), and (100, 52) to (200, 50)
    ''' puts it at (100, 50).
    ''' </summary>
    Private Function DrawProfLineDesign(ByVal startPoint As DrawPoint, ByVal endPoint As DrawPoint) As Integer
        ' Draw design line
        Dim da As Integer = -1
        Dim dobj As New DrawObject
        Dim de As DrawingElement
        dobj.Show = True
        dobj.GeomType = Styles.GeomDesign.ToString

        ' Get the corner point of the design triangle
        Dim gp As New DrawPoint

        ' Figure out where the vertical point should be
        If startPoint.YCoordinate < endPoint.YCoordinate Then
            gp = New DrawPoint(endPoint.XCoordinate, startPoint.YCoordinate)
        Else
            gp = New DrawPoint(startPoint.XCoordinate, endPoint.YCoordinate)
        End If

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = startPoint
            .EndPoint = gp
            ' The triangle's legs exist as elements but are hidden.
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = gp
            .EndPoint = endPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)


        If dobj.hasElements Then
            da = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)


        End If

        Return da

    End Function

    ''' <summary>
    ''' Adds two hidden lines, VPC to VPI and VPI to VPT, showing the tangents a parabolic curve
    ''' replaces. Returns the object's index, or -1.
    ''' </summary>
    Private Function DrawParaCurveDesign(ByVal startPoint As DrawPoint, ByVal endPoint As DrawPoint, ByVal pviPoint As DrawPoint) As Integer
        ' Draw design line
        Dim da As Integer = -1
        Dim dobj As New DrawObject
        Dim de As DrawingElement
        dobj.Show = True
        dobj.GeomType = Styles.GeomDesign.ToString

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = startPoint
            .EndPoint = pviPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = pviPoint
            .EndPoint = endPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        If dobj.hasElements Then
            da = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)


        End If

        Return da
    End Function

    ''' <summary>
    ''' Adds six hidden lines that join the start, end, center and PVI points in pairs, and returns
    ''' the object's index, or -1.
    ''' </summary>
    Private Function DrawCurveDesign(ByVal startPoint As DrawPoint, ByVal endPoint As DrawPoint, ByVal centerPoint As DrawPoint, ByVal pviPoint As DrawPoint) As Integer
        Dim da As Integer = -1

        Dim dobj As New DrawObject
        Dim de As DrawingElement
        dobj.Show = True
        dobj.GeomType = Styles.GeomDesign.ToString

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = startPoint
            .EndPoint = centerPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = centerPoint
            .EndPoint = endPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = startPoint
            .EndPoint = pviPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = pviPoint
            .EndPoint = endPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)


        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = pviPoint
            .EndPoint = centerPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        de = New DrawingElement()
        With de
            .DrawElementType = DrawingElement.ElementType.Line
            .StartPoint = startPoint
            .EndPoint = endPoint
            .ShowElement = False
        End With

        dobj.AddDrawElement(de)

        If dobj.hasElements Then
            da = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)


        End If

        Return da

    End Function

    ''' <summary>
    ''' Returns the next sibling that is not a comment. Called on the last child, NextSibling is
    ''' Nothing and reading Name throws, which the caller's Catch receives.
    ''' </summary>
    Private Function getNextSibling(ByVal node As XmlNode) As XmlNode
        Dim s As XmlNode
        s = node
        ' get the next sibling that is an element, lets ignore comments and ....
        Do
            s = s.NextSibling()
        Loop While s.Name() = "#comment"

        Return s
    End Function

    ''' <summary>
    ''' Loads data related to a profile surface and draws to the profile screen
    ''' </summary>
    Private Function LoadProfileSurf(ByVal profSurf As XmlNode, ByRef profTreeNode As TreeNode) As DictionaryEntry
        ' loads profSurf,  profile surface data
        Dim profileData As New DictionaryEntry
        ' Loads only the first direct PntList2D. The entry is always returned, so profileList gets
        ' one even when there are no points, but the tree node is added only when points exist.
        Dim ProfEleData As New SortedList

        Dim xPntList As XmlNode
        Dim attr As XmlNode = profSurf.Attributes.GetNamedItem("name")
        Dim elemName As String = "ProfSurf"
        If attr IsNot Nothing Then
            elemName = attr.InnerText
        End If

        profileData.Value = ProfEleData
        profileData.Key = elemName

        xPntList = profSurf.SelectSingleNode("./lx:PntList2D", nsmgr)
        If xPntList IsNot Nothing Then
            Dim tn As New TreeNode(elemName, 0, 0)
            tn.Checked = True
            tn.Tag = New DictionaryEntry(Nothing, profileData)

            ' Load data into list
            LoadPnt2dList(xPntList, profileData, ProfEleData, tn)
            profTreeNode.Nodes.Add(tn)
        End If

        Return profileData
    End Function

    ''' <summary>
    ''' Draws consecutive point pairs as separate line objects in the profile view. Each line gets a
    ''' tree node and a classLineData entry keyed by its index. Example: "0 100 50 102" gives
    ''' GetDrawPoint("100 0") and then GetDrawPoint("102 50"), joined by one line.
    ''' </summary>
    Private Sub LoadPnt2dList(ByRef oPnt2dList As XmlNode, ByRef profData As DictionaryEntry, ByRef ProfEleData As SortedList, ByVal profileNode As TreeNode)
        Dim line() As String = oPnt2dList.InnerText.Split(New Char() {" "c})
        Dim lastpnt As DrawPoint = Nothing
        Dim pnt As DrawPoint = Nothing
        ' Add data
        For index As Integer = 1 To line.Length - 1 Step 2
            pnt = GetDrawPoint(line(index).Replace(" ", "") & " " & line(index - 1).Replace(" ", ""))
            ' A segment is made from the second point on, so n points give n-1 objects.
            If index > 1 Then
                ' Create graphics draw objects
                Dim dobj = New DrawObject
                dobj.Show = True
                dobj.GeomType = Styles.ProfSurf.ToString

                Dim cld As New classLineData(lastpnt, pnt)
                Dim de As DrawingElement = New DrawingElement()
                With de
                    .DrawElementType = DrawingElement.ElementType.Line
                    .StartPoint = lastpnt
                    .EndPoint = pnt
                End With
                dobj.AddDrawElement(de)

                ' Add the draw object to the profile view
                Dim dobjRef As Integer = frmMain.GraphicsPlaneProfileView.AddDrawingObject(dobj)

                ' add graphic item to treenode Tag DictionaryEntry without the components 

                Dim sDobRef As String = dobjRef.ToString
                ' The same index is repeated, so the Key has the same two-number form as ProfAlign
                ' line tags.
                sDobRef &= " " & dobjRef.ToString
                Dim tn As New TreeNode("Line", 0, 0)
                tn.Checked = True
                tn.Tag = New DictionaryEntry(sDobRef, profData)
                profileNode.Nodes.Add(tn)
                ' Keyed by profile-view index like ProfAlign data. A duplicate index would make
                ' SortedList.Add throw.
                ProfEleData.Add(dobjRef, cld)

            End If
            ' The end of this segment becomes the start of the next one.
            lastpnt = pnt
        Next
    End Sub

#End Region


End Module
