' Builds tree-view nodes and plan-view drawing objects for LandXML pipe networks.
' LoadAllPipeNetworks makes one top node, and LoadPipeNetwork finds every PipeNetwork descendant
' through nsmgr with the lx prefix. For each network it loads structures first and then pipes.
' Each structure's center is registered with ptMgr under the structure's name, and each pipe looks
' up its start and end points through ptMgr.GetPnPoint, so the order matters. Each structure or
' pipe node's Tag holds a DictionaryEntry of its drawing-object index and its info object. Option
' Compare Text makes the string Select Case matches on element names case-insensitive.
Option Compare Text
Imports System.Xml

Module moduleLoadPipeNetworks
    ''' <summary>
    ''' Any exception is logged, and the top node is then not added to the root.
    ''' </summary>
    Public Sub LoadAllPipeNetworks(ByRef current As XmlNode, rootTreeNode As TreeNode)
        Dim tnPipeNetworks As TreeNode
        Try
            tnPipeNetworks = New TreeNode(current.Name, ImageIndex:=0, SelectedImageIndex:=0)
            tnPipeNetworks.Checked = True
            LoadPipeNetwork(tnPipeNetworks, current)
            ' The node is attached only after all networks below it are built.
            rootTreeNode.Nodes.Add(tnPipeNetworks)
        Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message, UpdateListView:=True)
        End Try
    End Sub

    Private Sub LoadPipeNetwork(ByRef tnPipeNetworks As TreeNode, ByRef xmlNode As XmlNode)
        ' The ".//" path also matches nested PipeNetwork elements. Each network has its own Try,
        ' so a failing network is logged and only its node is left out.
        For Each xmlPipeNetwork As XmlNode In xmlNode.SelectNodes(".//lx:PipeNetwork", nsmgr)
            Try
                Dim strName As String = "PipeNetwork"
                Dim xmlAttribute As XmlNode = Nothing
                xmlAttribute = xmlPipeNetwork.Attributes.GetNamedItem("name")
                ' Without a name attribute, the node keeps the label "PipeNetwork".
                If xmlAttribute IsNot Nothing Then strName = xmlAttribute.Value
                Dim tnPipeNetwork As TreeNode = New TreeNode(strName, ImageIndex:=0, SelectedImageIndex:=0)   'new tree node for the pipe network
                tnPipeNetwork.Checked = True
                ' Only the first Structs descendant is used; the same holds for Pipes below.
                Dim xnStructs As XmlNode = xmlPipeNetwork.SelectSingleNode(".//lx:Structs", nsmgr)
                ' Structures must load before pipes so their center points are already registered
                ' when pipes resolve their references.
                If xnStructs IsNot Nothing Then LoadPipeNetworkStructures(tnPipeNetwork, xnStructs)
                Dim xnPipes As XmlNode = xmlPipeNetwork.SelectSingleNode(".//lx:Pipes", nsmgr)
                If xnPipes IsNot Nothing Then LoadPipeNetworkPipes(tnPipeNetwork, xnPipes)
                tnPipeNetworks.Nodes.Add(tnPipeNetwork)
            Catch ex As Exception
                frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message
                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message, UpdateListView:=True)
            End Try
        Next
    End Sub

    Private Sub LoadPipeNetworkStructures(ByRef tnPipeNetwork As TreeNode, xmlNodeStructures As XmlNode)
        Try
            Dim xmlNodeStructs As IEnumerator = xmlNodeStructures.SelectNodes(".//lx:Struct", nsmgr).GetEnumerator
            Dim tnStructs As TreeNode = New TreeNode("Structs", 0, 0)
            tnStructs.Checked = True
            ' The "Structs" node is attached even when no Struct elements are found.
            tnPipeNetwork.Nodes.Add(tnStructs)
            Do While (xmlNodeStructs.MoveNext())
                Dim xmlNodeStructure As XmlNode = xmlNodeStructs.Current
                Dim strNameDef = xmlNodeStructure.Name
                ' Without a name attribute, the node is labelled with the element name.
                Dim xmlNodeName = xmlNodeStructure.Attributes.GetNamedItem("name")
                If xmlNodeName IsNot Nothing Then
                    Dim strName = xmlNodeName.InnerText
                    strNameDef = strName
                End If
                Dim tnStruct As TreeNode = New TreeNode(strNameDef, 0, 0)
                tnStruct.Checked = True
                ' Stays 0 when LoadStruct adds no drawing object, for example when the structure
                ' has no Center.
                Dim index As Integer = 0
                Dim [Structure] As StructInfo = LoadStruct(tnStruct, xmlNodeStructure, index)
                If [Structure] IsNot Nothing Then
                    ' Names the center point and registers it with ptMgr, which is where
                    ' LoadPipe's GetPnPoint lookups find it.
                    [Structure].Center.PointName = [Structure].name
                    ptMgr.AddPnPoint([Structure].Center)
                    ' The Tag pairs the plan-view drawing index with the parsed structure.
                    tnStruct.Tag = New DictionaryEntry(index, [Structure])
                    [Structure].ToTreeNode(tnStruct)
                    tnStructs.Nodes.Add(tnStruct)
                Else : WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: Failed to load structure data for, " & strNameDef & ".", UpdateListView:=True)
                End If
            Loop
        Catch ex As Exception
            ' An exception here ends the loop: the remaining structures are skipped, and those
            ' already added stay in the tree.
            frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message, UpdateListView:=True)
        End Try
    End Sub

    Private Sub LoadPipeNetworkPipes(ByRef tnPipeNetwork As TreeNode, xmlNodePipes As XmlNode)
        Try
            ' Same flow as the structures: every Pipe descendant gets a node, and an exception
            ' stops the rest of the loop.
            Dim xmlNodeStructs As IEnumerator = xmlNodePipes.SelectNodes(".//lx:Pipe", nsmgr).GetEnumerator
            Dim tnPipes As TreeNode = New TreeNode("Pipes", 0, 0)
            tnPipes.Checked = True
            tnPipeNetwork.Nodes.Add(tnPipes)
            Do While (xmlNodeStructs.MoveNext())
                Dim xmlNodePipe As XmlNode = xmlNodeStructs.Current
                Dim strNameDef = xmlNodePipe.Name
                Dim xmlNodeName = xmlNodePipe.Attributes.GetNamedItem("name")
                If xmlNodeName IsNot Nothing Then
                    Dim strName = xmlNodeName.InnerText
                    strNameDef = strName
                End If
                Dim tnPipe As TreeNode = New TreeNode(strNameDef, 0, 0)
                tnPipe.Checked = True
                Dim index As Integer = 0
                ' index receives the drawing-object index, or stays 0 when the pipe's end points
                ' cannot be found.
                Dim pipe As PipeInfo = LoadPipe(tnPipe, xmlNodePipe, index)
                If pipe IsNot Nothing Then
                    tnPipe.Tag = New DictionaryEntry(index, pipe)
                    pipe.ToTreeNode(tnPipe)
                    tnPipes.Nodes.Add(tnPipe)
                Else : WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: Failed to load pipe data for, " & strNameDef & ".", UpdateListView:=True)
                End If
            Loop
        Catch ex As Exception
            ' Pipes added before the failure remain under the "Pipes" node.
            frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message, UpdateListView:=True)
        End Try
    End Sub

    ''' <summary>
    ''' Parses a Struct element's children into a StructInfo. If a center was found, it adds one
    ''' STRUCT drawing element to the plan view and returns its index through index. Returns Nothing
    ''' after a logged exception. When several type elements appear, the last one sets Type.
    ''' </summary>
    Private Function LoadStruct(tnStruct As TreeNode, xmlStruct As XmlNode, ByRef index As Integer) As StructInfo
        Try
            Dim [Structure] As New StructInfo(xmlStruct)
            For Each xmlStructPart As XmlNode In xmlStruct.ChildNodes
                Select Case xmlStructPart.Name
                    Case "Center"
                        ' The center is first parsed from the element text.
                        [Structure].Center = Utils.GetDrawPoint(xmlStructPart.InnerText)
                        Dim pntRef As XmlNode = xmlStructPart.Attributes.GetNamedItem("pntRef")
                        ' A pntRef attribute replaces the inline coordinates with the named point
                        ' from ptMgr.
                        If pntRef IsNot Nothing Then
                            Dim pntName As String = pntRef.Value
                            [Structure].Center = ptMgr.GetCgPoint(pntName)
                        End If
                    Case "Invert"
                        [Structure].Inverts.Add(New StructInfo.Invert(xmlStructPart))
                    ' Child element names are matched against the enum member names, so each case
                    ' needs the element name to equal the member name, ignoring case.
                    Case StructInfo.StructType.CircStruct.ToString
                        [Structure].CircStruct = New StructInfo.classCircStruct(xmlStructPart)
                        [Structure].Type = StructInfo.StructType.CircStruct
                    Case StructInfo.StructType.RectStruct.ToString
                        [Structure].RectStruct = New StructInfo.classRectStruct(xmlStructPart)
                        [Structure].Type = StructInfo.StructType.RectStruct
                    Case StructInfo.StructType.InletStruct.ToString
                        [Structure].InletStruct = New StructInfo.classMiscStruct(xmlStructPart)
                        [Structure].Type = StructInfo.StructType.InletStruct
                    Case StructInfo.StructType.OutletStruct.ToString
                        [Structure].OutletStruct = New StructInfo.classMiscStruct(xmlStructPart)
                        [Structure].Type = StructInfo.StructType.OutletStruct
                    Case StructInfo.StructType.Connection.ToString
                        [Structure].Connection = New StructInfo.classMiscStruct(xmlStructPart)
                        [Structure].Type = StructInfo.StructType.Connection
                End Select
            Next
            If [Structure].Center IsNot Nothing Then
                Dim drObject As DrawObject = New DrawObject
                ' Name and ID hold the numeric value of Type as text, not its name.
                drObject.Name = CStr(CInt([Structure].Type))
                drObject.GeomType = moduleStyles.Styles.Structure.ToString
                Dim drElement As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.STRUCT,
                                                          .CenterPoint = [Structure].Center, .ID = CStr(CInt([Structure].Type))}
                drObject.AddDrawElement(drElement)
                ' The plan view's index is passed back for the tree node's Tag.
                index = frmMain.GraphicsPlanePlanView.AddDrawingObject(drObject)
            End If
            Return [Structure]
        Catch ex As Exception
            frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message, UpdateListView:=True)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Parses a Pipe element's children into a PipeInfo. It draws a LINE between the points
    ''' registered for refStart and refEnd, returns the drawing index through index, and returns
    ''' Nothing after a logged exception.
    ''' </summary>
    Private Function LoadPipe(tnPipe As TreeNode, xmlPipe As XmlNode, ByRef index As Integer) As PipeInfo
        Try
            Dim pipe As New PipeInfo(xmlPipe)
            For Each pipePart As XmlNode In xmlPipe.ChildNodes
                Select Case pipePart.Name
                    Case "Center"
                        ' As with structures, a pntRef attribute replaces the inline center
                        ' coordinates.
                        pipe.Center = Utils.GetDrawPoint(pipePart.InnerText)
                        Dim pntRef As XmlNode = pipePart.Attributes.GetNamedItem("pntRef")
                        If pntRef IsNot Nothing Then
                            Dim pntName As String = pntRef.Value
                            pipe.Center = ptMgr.GetCgPoint(pntName)
                        End If
                    Case "PipeFlow"
                        pipe.PipeFlow = New PipeInfo.classPipeFlow(pipePart)
                    Case PipeInfo.PipeType.CircPipe.ToString
                        pipe.CircPipe = New PipeInfo.classCircPipe(pipePart)
                        pipe.Type = PipeInfo.PipeType.CircPipe
                    Case PipeInfo.PipeType.EggPipe.ToString
                        pipe.EggPipe = New PipeInfo.classEggPipe(pipePart)
                        pipe.Type = PipeInfo.PipeType.EggPipe
                    Case PipeInfo.PipeType.ElliPipe.ToString
                        pipe.ElliPipe = New PipeInfo.classElliPipe(pipePart)
                        pipe.Type = PipeInfo.PipeType.ElliPipe
                    Case PipeInfo.PipeType.RectPipe.ToString
                        pipe.RectPipe = New PipeInfo.classRectPipe(pipePart)
                        pipe.Type = PipeInfo.PipeType.RectPipe
                    Case "Channel"
                        pipe.Channel = New PipeInfo.classChannel(pipePart)
                        pipe.Type = PipeInfo.PipeType.Channel
                End Select
            Next
            'add pipe graphics here 
            Dim startPoint As DrawPoint = Nothing
            Dim endPoint As DrawPoint = Nothing
            ' A failed point lookup is only logged, so the pipe is still returned, just without
            ' graphics.
            Try
                startPoint = ptMgr.GetPnPoint(pipe.Attributes.refStart)
                endPoint = ptMgr.GetPnPoint(pipe.Attributes.refEnd)
            Catch ex As Exception
                WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & ", getting reference Point. Reason: " & ex.Message, UpdateListView:=True)
            End Try
            ' The line is drawn only when both referenced structure points were found.
            If (startPoint IsNot Nothing) And (endPoint IsNot Nothing) Then
                Dim drObject As DrawObject = New DrawObject
                drObject.Name = CStr(CInt(pipe.Type))
                drObject.GeomType = moduleStyles.Styles.Pipe.ToString
                Dim drElement As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.LINE,
                                                          .StartPoint = startPoint, .EndPoint = endPoint, .ID = CStr(CInt(pipe.Type))}
                drObject.AddDrawElement(drElement)
                index = frmMain.GraphicsPlanePlanView.AddDrawingObject(drObject)
            End If

            Return pipe
        Catch ex As Exception
            frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message
            WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                           " Reason: " & ex.Message, UpdateListView:=True)
        End Try
        Return Nothing
    End Function
End Module
