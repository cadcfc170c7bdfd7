' Turns the PlanFeature elements of a LandXML document into plan-view drawing objects and a
' matching checked tree of TreeNodes. LoadAllPlanFeatures passes a parent XML node to
' LoadPlanFeatureGroup, which visits each PlanFeature and calls LoadPlanFeature. That method reads
' the feature's first CoordGeom through the Line, Curve and Chain loaders, each of which adds
' drawing objects to the plan view and returns their indices as a space-separated string kept in
' tree node tags. Chains are split into straight runs and curve runs by ProcessChainPoints and
' ProcessCurvePoints, which classify each curve run with CurveData. The module shares curKey and
' the PlanFeatures name cache between calls, so a feature without geometry can only reuse a name
' loaded before it.
Option Compare Text

Module module_LoadPlanFeatures

   ''' <summary>
   ''' Cache from plan feature name to the index string of its CoordGeom drawing objects, e.g. "12
   ''' 13 14 ". It must exist before loading starts, and only the first feature loaded under a given
   ''' name is stored.
   ''' </summary>
   Public PlanFeatures As SortedList

   ''' <summary>
   ''' Name of the PlanFeature being loaded, set by LoadPlanFeatureGroup immediately before
   ''' LoadPlanFeature reads it as the cache key; it is reset for every feature so a feature without
   ''' a name attribute does not pick up the previous name.
   ''' </summary>
   Private curKey As String

   ''' <summary>
   ''' Holds one run of consecutive CURVE points taken from a chain, together with the point before
   ''' the run and the point after it, so ProcessCurvePoints can pick a drawing method by the run
   ''' length.
   ''' </summary>
   Private Class CurveData

      Public Enum CurveType
         SinglePoint
         ThreePoint
         MultiPoint
         Unknown
      End Enum

      Private _ptPrecedes As DrawPoint = Nothing
      Private _ptFollows As DrawPoint = Nothing
      Private _plist As New List(Of DrawPoint)

      Property PtPrecedes As DrawPoint
         Set(value As DrawPoint)
            _ptPrecedes = value
         End Set
         Get
            Return _ptPrecedes
         End Get
      End Property

      Property PtFollows As DrawPoint
         Set(value As DrawPoint)
            _ptFollows = value
         End Set
         Get
            Return _ptFollows
         End Get
      End Property

      ReadOnly Property Count As Integer
         Get
            Return _plist.Count
         End Get
      End Property

      Property plist As List(Of DrawPoint)
         Get
            Return _plist
         End Get
         Set(value As List(Of DrawPoint))
            _plist = value
         End Set
      End Property

      ''' <summary>
      ''' Classifies the run by its point count: 1 gives SinglePoint, 3 gives ThreePoint, 4 or more
      ''' gives MultiPoint, and 0 or 2 fall to Unknown.
      ''' </summary>
      ReadOnly Property Type As CurveType
         Get
            Select Case Count
               Case 1
                  Return CurveType.SinglePoint
               Case 3
                  Return CurveType.ThreePoint
               Case Is > 3
                  Return CurveType.MultiPoint
               Case Else
                  Return CurveType.Unknown
            End Select
         End Get
      End Property

   End Class

   ''' <summary>
   ''' Creates a tree node labelled with the XML element name, plus its name attribute when present,
   ''' fills it with the group's plan features and only then attaches it to rootTreeNode; an
   ''' exception is logged and leaves the root without the new node, while drawing objects already
   ''' added to the plan view remain.
   ''' </summary>
   Public Sub LoadAllPlanFeatures(ByRef current As Xml.XmlNode, rootTreeNode As TreeNode)
      Dim treeNodeName As String
      Try
         treeNodeName = current.Name
         If current.Attributes.GetNamedItem("name") IsNot Nothing Then treeNodeName &= " - " & current.Attributes.GetNamedItem("name").Value

         Dim treeNode As New TreeNode(treeNodeName, 0, 0) With {.Checked = True}
         LoadPlanFeatureGroup(treeNode, current)
         rootTreeNode.Nodes.Add(treeNode)
      Catch ex As Exception
         WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
      End Try
   End Sub


   Private Sub LoadPlanFeatureGroup(ByRef oTreeNode As TreeNode, ByRef xmlNode As Xml.XmlNode)
      ' The .// path finds PlanFeature elements at any depth below xmlNode, in document order,
      ' using the lx prefix registered in nsmgr.
      For Each planFeatureNode As Xml.XmlNode In xmlNode.SelectNodes(".//lx:PlanFeature", nsmgr)
         Dim treeNodeName = planFeatureNode.Name
         curKey = ""
         If planFeatureNode.Attributes.GetNamedItem("name") IsNot Nothing Then
            curKey = planFeatureNode.Attributes.GetNamedItem("name").Value
            treeNodeName &= " - " & curKey
         End If

         Dim planFeatureTreeNode As New TreeNode(treeNodeName, 0, 0) With {.Checked = True}
         'First process only the top level name if it does not exist already
         Dim returnValue As String = ""
         returnValue = LoadPlanFeature(planFeatureTreeNode, planFeatureNode)
         ' The tag carries the feature's index string with no value; in the reuse case
         ' LoadPlanFeature already set the same string, so this assignment only repeats it.
         planFeatureTreeNode.Tag = New DictionaryEntry(returnValue, Nothing)
         oTreeNode.Nodes.Add(planFeatureTreeNode)
      Next
   End Sub

   ''' <summary>
   ''' Returns the index string for one feature in one of three ways: a CoordGeom is loaded into a
   ''' child tree node and cached if the name is new; without a CoordGeom a cached name is reused
   ''' and no child node is added; otherwise the result is empty. Only the first CoordGeom
   ''' descendant is read. Exceptions are shown in the status bar and logged, and whatever string
   ''' was built so far is returned.
   ''' </summary>
   Private Function LoadPlanFeature(ByRef oTreeNode As TreeNode, ByVal xmlNode As Xml.XmlNode) As String

      Dim returnValue = ""

      Try
         'First try to find a CoorGeom node
         Dim curCoorGeomNode As Xml.XmlNode = xmlNode.SelectSingleNode(".//lx:CoordGeom", nsmgr)
         If curCoorGeomNode Is Nothing Then
            'A plan feature without geometry may reuse the geometry of an earlier
            'plan feature with the same name, e.g.
            '<PlanFeature name="110+50.00                " state="proposed" />

            If PlanFeatures.Contains(curKey) Then
               ' Reuse gives the feature's node the cached indices, so the tree entry points at
               ' the drawing objects of the earlier feature and nothing is drawn again.
               oTreeNode.Tag = New DictionaryEntry(PlanFeatures.Item(curKey), Nothing)
               returnValue = PlanFeatures.Item(curKey)
               Return returnValue
            End If
         Else
            Dim treeNode As New TreeNode("CoordGeom", 0, 0) With {.Checked = True}
            returnValue = LoadCoorGeom(treeNode, curCoorGeomNode)
            treeNode.Tag = New DictionaryEntry(returnValue, Nothing)
            oTreeNode.Nodes.Add(treeNode)

            ' SortedList.Add throws on a duplicate key, so this check keeps the first geometry
            ' stored under a name while later features with the same name still draw their own
            ' geometry.
            If PlanFeatures.Contains(curKey) = False Then
               'store the value of the CoordGeom
               PlanFeatures.Add(curKey, returnValue)
            End If
         End If
      Catch ex As Exception
         frmMain.ToolStripStatusLabel1.Text = "Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message
         WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
      End Try

      Return returnValue

   End Function

   ''' <summary>
   ''' Concatenates the results of the three loaders in the order lines, curves, chains; each index
   ''' is followed by a space, so "4 5 " plus "6 " gives "4 5 6 ". All three loaders add their tree
   ''' nodes directly under oTreeNode.
   ''' </summary>
   Private Function LoadCoorGeom(ByVal oTreeNode As TreeNode, ByVal xmlnode1 As Xml.XmlNode) As String
      Dim returnValue = ""
      returnValue = LoadCoorGeomLine(oTreeNode, xmlnode1)
      returnValue &= LoadCoorGeomCurves(oTreeNode, xmlnode1)
      returnValue &= LoadCoorGeomChain(oTreeNode, xmlnode1)
      Return returnValue
   End Function

   ''' <summary>
   ''' Each Line element becomes its own drawing object with a single LINE element. An exception,
   ''' such as one from a Line without Start or End, ends the loop; lines already added stay in the
   ''' plan view and in the returned string.
   ''' </summary>
   Private Function LoadCoorGeomLine(ByVal oTreeNode As TreeNode, ByVal xmlnode1 As Xml.XmlNode) As String
      Dim returnValue = ""
      Try
         Dim lineNodes As Xml.XmlNodeList = xmlnode1.SelectNodes(".//lx:Line", nsmgr)
         Dim oIndex As Integer
         For lineCounter As Integer = 0 To lineNodes.Count - 1
            Dim oDrwObj As New DrawObject
            Dim curLineNode As Xml.XmlNode = lineNodes.Item(lineCounter)
            oDrwObj.GeomType = Styles.PlanFeature.ToString

            Dim pnt1 As DrawPoint
            Dim StartNode As Xml.XmlNode = curLineNode.SelectSingleNode(".//lx:Start", nsmgr)
            Dim pntRef As Xml.XmlNode = StartNode.Attributes.GetNamedItem("pntRef")
            If pntRef Is Nothing Then
               'The point is defined in text format instead of using just pnt references
               pnt1 = Utils.GetDrawPoint(StartNode.InnerText)
            Else
               pnt1 = ptMgr.GetCgPoint(pntRef.Value)
            End If

            Dim EndNode As Xml.XmlNode = curLineNode.SelectSingleNode(".//lx:End", nsmgr)
            pntRef = EndNode.Attributes.GetNamedItem("pntRef")
            Dim pnt2 As DrawPoint
            If pntRef Is Nothing Then
               'The point is defined in text format instead of using just pnt references
               pnt2 = Utils.GetDrawPoint(EndNode.InnerText)
            Else
               pnt2 = ptMgr.GetCgPoint(pntRef.Value)
            End If
            Dim oEle As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.LINE, .StartPoint = pnt1, .EndPoint = pnt2}
            oDrwObj.AddDrawElement(oEle)
            ' AddDrawingObject returns the object's index in the plan view; the same index goes
            ' into the returned string and into the tree node tag, which links the tree entry to
            ' its graphic.
            oIndex = frmMain.GraphicsPlanePlanView.AddDrawingObject(oDrwObj)
            returnValue &= oIndex.ToString & " "
            'Add the line to the tree node
            Dim oTreeNode1 As New TreeNode("Line", 0, 0) With {.Checked = True}
            oTreeNode1.Tag = New DictionaryEntry(oIndex, Nothing)
            oTreeNode.Nodes.Add(oTreeNode1)
         Next
      Catch ex As Exception
         WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
      End Try
      Return returnValue
   End Function

   ''' <summary>
   ''' Each Curve element becomes its own drawing object only when it is an arc. Missing attributes
   ''' default to crvType ARC, radius 0 and clockwise rotation. Val reads the leading number of
   ''' radius, so a non-numeric value gives 0. As with lines, an exception ends the loop but keeps
   ''' what was already added.
   ''' </summary>
   Private Function LoadCoorGeomCurves(ByVal oTreeNode As TreeNode, ByVal xmlnode1 As Xml.XmlNode) As String
      Dim returnValue = ""
      Try
         Dim lineNodes As Xml.XmlNodeList = xmlnode1.SelectNodes(".//lx:Curve", nsmgr)
         For lineCounter As Integer = 0 To lineNodes.Count - 1
            Dim oDrwObj As New DrawObject
            Dim curLineNode As Xml.XmlNode = lineNodes.Item(lineCounter)
            Dim oIndex As Integer
            'Default for an arc
            oDrwObj.GeomType = Styles.PlanFeature.ToString
            Dim crvType As String = "ARC"
            Dim radius As Double = 0
            Dim dir As Boolean = True
            Dim tmpNode As Xml.XmlNode = Nothing
            tmpNode = curLineNode.Attributes.GetNamedItem("crvType")
            If tmpNode IsNot Nothing Then
               crvType = tmpNode.Value
            End If
            tmpNode = curLineNode.Attributes.GetNamedItem("radius")
            If tmpNode IsNot Nothing Then
               radius = Val(tmpNode.Value)
            End If
            tmpNode = curLineNode.Attributes.GetNamedItem("rot")
            If tmpNode IsNot Nothing Then
               ' Only a value equal to CW after trimming and upper-casing, e.g. " cw", sets
               ' clockwise; any other value, such as ccw, makes the arc counter-clockwise.
               dir = (Trim(tmpNode.Value).ToUpper = "CW")
            End If

            Dim pnt1, pnt2, pnt3 As DrawPoint
            Dim tmp As Xml.XmlNode = curLineNode.SelectSingleNode(".//lx:Start", nsmgr)
            Dim pntRef As Xml.XmlNode = tmp.Attributes.GetNamedItem("pntRef")
            If pntRef Is Nothing Then
               pnt1 = Utils.GetDrawPoint(tmp.InnerText)
            Else
               pnt1 = ptMgr.GetCgPoint(pntRef.Value)
            End If

            tmp = curLineNode.SelectSingleNode(".//lx:Center", nsmgr)
            pntRef = tmp.Attributes.GetNamedItem("pntRef")
            If pntRef Is Nothing Then
               pnt2 = Utils.GetDrawPoint(tmp.InnerText)
            Else
               pnt2 = ptMgr.GetCgPoint(pntRef.Value)
            End If

            tmp = curLineNode.SelectSingleNode(".//lx:End", nsmgr)
            pntRef = tmp.Attributes.GetNamedItem("pntRef")
            If pntRef Is Nothing Then
               pnt3 = Utils.GetDrawPoint(tmp.InnerText)
            Else
               pnt3 = ptMgr.GetCgPoint(pntRef.Value)
            End If
            Dim oELE As DrawingElement = Nothing
            'Only arcs are drawn
            Select Case crvType.ToUpper
               Case "ARC"
                  oELE = New DrawingElement With {.DrawElementType = DrawingElement.ElementType.ARC,
                                                  .StartPoint = pnt1,
                                                  .CenterPoint = pnt2,
                                                  .EndPoint = pnt3,
                                                  .Radius = radius,
                                                  .IsCW = dir}
            End Select

            If oELE Is Nothing = False Then
               oDrwObj.AddDrawElement(oELE)
               oIndex = frmMain.GraphicsPlanePlanView.AddDrawingObject(oDrwObj)
               returnValue &= oIndex.ToString & " "
               'Add the arc to the tree node
               Dim oTreeNode1 As New TreeNode("Curve", 0, 0) With {.Checked = True}
               oTreeNode1.Tag = New DictionaryEntry(oIndex, Nothing)
               oTreeNode.Nodes.Add(oTreeNode1)
            End If
         Next
      Catch ex As Exception
         WriteLog("Exception in: " & System.Reflection.MethodInfo.GetCurrentMethod.Name & " Reason: " & ex.Message, True)
      End Try
      Return returnValue
   End Function

   ''' <summary>
   ''' Each Chain lists point names separated by single spaces. Names are resolved through ptMgr,
   ''' unknown names are logged and skipped, and the remaining points are drawn as one drawing
   ''' object. The per-chain Try lets a failing chain be logged without stopping the others.
   ''' </summary>
   Private Function LoadCoorGeomChain(ByVal oTreeNode As TreeNode, ByVal xmlnode1 As Xml.XmlNode) As String

      Dim returnValue = ""
      Dim chainNodes As Xml.XmlNodeList = xmlnode1.SelectNodes(".//lx:Chain", nsmgr)
      For chainCounter As Integer = 0 To chainNodes.Count - 1
         Try
            Dim curChainNode As Xml.XmlNode = chainNodes(chainCounter)

            Dim FeaturePointList As New List(Of DrawPoint)

            Dim pntNames() As String = Trim(curChainNode.InnerText).Split(CChar(" "))
            Dim i As Integer
            Dim p1 As DrawPoint

            Try
               For i = 0 To pntNames.Length - 1
                  p1 = ptMgr.GetCgPoint(pntNames(i))
                  If p1 IsNot Nothing Then
                     ' Each resolved point gets its name from the chain and is marked as COGO, so
                     ' its tree label and type are set before drawing.
                     p1.PointName = pntNames(i)
                     p1.PType = DrawPoint.PointType.COGO
                     FeaturePointList.Add(p1)
                  Else
                     WriteLog("Error: Point - " & pntNames(i) & ", found in chain data for a plan feature is not defined.", True)
                  End If
               Next
            Catch ex As Exception
               WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)
            End Try

            Dim oDrwobj As New DrawObject With {.Show = True, .GeomType = Styles.PlanFeature.ToString}
            Dim oIndex As Integer
            Dim nodeName As String = curChainNode.Name
            If curChainNode.Attributes.GetNamedItem("name") IsNot Nothing Then nodeName &= " - " & curChainNode.Attributes.GetNamedItem("name").Value
            ' Fewer than two resolved points cannot form a segment, so such a chain is logged and
            ' produces no graphic and no tree node.
            If FeaturePointList.Count > 1 Then
               oIndex = ProcessChainPoints(FeaturePointList, oDrwobj)
               ' A result of -1 means ProcessChainPoints produced no elements and added nothing to
               ' the plan view, so the chain gets no tree node.
               If oIndex = -1 Then Continue For
               returnValue &= oIndex.ToString & " "
               'Add the chain to the tree node
               Dim oTreeNode1 As New TreeNode(nodeName, 0, 0) With {.Checked = True}
               oTreeNode1.Tag = New DictionaryEntry(oIndex, Nothing)
               Dim chainTreeNode As TreeNode = oTreeNode1
               For Each cgPoint As DrawPoint In FeaturePointList
                  ' Each point becomes a child node labelled with its name and geometry type and
                  ' tagged with the point's own graphic index rather than the chain's.
                  oTreeNode1 = New TreeNode(cgPoint.PointName & " - " & cgPoint.PointGeometry.ToString) With {.Checked = True}
                  oTreeNode1.Tag = New DictionaryEntry(cgPoint.GraphicIndex, Nothing)
                  chainTreeNode.Nodes.Add(oTreeNode1)
               Next
               oTreeNode.Nodes.Add(chainTreeNode)
            Else
               WriteLog("Warning: " & nodeName & ", contains less than 2 points and was ignored.", True)
            End If
         Catch ex As Exception
            WriteLog("Exception in: " & System.Reflection.MethodBase.GetCurrentMethod().Name & " Reason: " & ex.Message, True)
         End Try
      Next
      Return returnValue
   End Function

   ''' <summary>
   ''' Starting at index, which ProcessChainPoints passes as the first CURVE point of a run,
   ''' collects consecutive CURVE points into a CurveData and takes the first non-CURVE point as the
   ''' follower. It then draws the run and returns the index of its last CURVE point. Example: types
   ''' POINT, CURVE, CURVE, CURVE, POINT with index 1 collect points 1 to 3, stop with the follower
   ''' at 4 and return 3.
   ''' </summary>
   Private Function ProcessCurvePoints(ByVal plist As List(Of DrawPoint), index As Integer, StartPoint As DrawPoint, ByVal drwObj As DrawObject) As Integer
      Dim CurveIndex As Integer = 0
      Dim cd As New CurveData
      ' Without a preceding point, the run's own first point is used as the predecessor.
      If StartPoint IsNot Nothing Then
         cd.PtPrecedes = StartPoint
      Else
         cd.PtPrecedes = plist(index)
      End If
      For CurveIndex = index To plist.Count - 1
         If plist(CurveIndex).PointGeometry = DrawPoint.PointType.CURVE Then
            cd.plist.Add(plist(CurveIndex))
         Else
            cd.PtFollows = plist(CurveIndex)
            Exit For
         End If
      Next

      ' When the run reaches the end of the list, the last point, which is itself a CURVE point of
      ' the run, becomes the follower; the name checks in ProcessSinglePointCurve then avoid a
      ' zero-length segment.
      If cd.PtFollows Is Nothing Then
         cd.PtFollows = plist(plist.Count - 1)
      End If

      Select Case cd.Type
         Case CurveData.CurveType.SinglePoint
            ProcessSinglePointCurve(cd, drwObj)
         Case CurveData.CurveType.ThreePoint
            ProcessThreePointCurve(cd, drwObj)
         Case CurveData.CurveType.MultiPoint
            ProcessMultiPointCurve(cd, drwObj)
         ' When called from ProcessChainPoints the run holds at least one point, so Unknown here
         ' means exactly two curve points, which are joined by straight lines.
         Case CurveData.CurveType.Unknown
            If cd.plist.Count = 2 Then
               'Do something with these points need to see what it is
               JustDrawLines(cd, drwObj)
            End If
      End Select

      ' After Exit For, CurveIndex sits on the follower, and after a full loop it equals
      ' plist.Count, so subtracting 1 gives the last CURVE point in both cases.
      Return CurveIndex - 1
   End Function

   ''' <summary>
   ''' A lone curve point between two distinct neighbours becomes one CURVE element through the
   ''' three points, so P1, C1, P2 gives a curve from P1 via C1 to P2. Otherwise straight lines join
   ''' the curve point to each neighbour with a different name, so a chain ending in C1, whose
   ''' follower is C1 itself, gets only the line from P1 to C1. StrComp follows Option Compare Text,
   ''' so names differing only in case count as equal.
   ''' </summary>
   Private Sub ProcessSinglePointCurve(cd As CurveData, ByVal drwObj As DrawObject)
      If cd.PtPrecedes IsNot Nothing And cd.PtFollows IsNot Nothing Then
         If StrComp(cd.PtPrecedes.PointName, cd.plist(0).PointName) <> 0 And StrComp(cd.PtFollows.PointName, cd.plist(0).PointName) <> 0 Then
            Dim drwElement As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.CURVE,
                                                       .StartPoint = cd.PtPrecedes,
                                                       .CenterPoint = cd.plist(0),
                                                       .EndPoint = cd.PtFollows}
            drwObj.AddDrawElement(drwElement)
            Exit Sub
         End If
      End If
      If cd.PtPrecedes IsNot Nothing And StrComp(cd.PtPrecedes.PointName, cd.plist(0).PointName) <> 0 Then
         Dim drwElement1 As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.LINE,
                                                     .StartPoint = cd.PtPrecedes,
                                                     .EndPoint = cd.plist(0)}
         drwObj.AddDrawElement(drwElement1)
      End If
      If cd.PtFollows IsNot Nothing And StrComp(cd.PtFollows.PointName, cd.plist(0).PointName) <> 0 Then
         Dim drwElement2 As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.LINE,
                                                     .StartPoint = cd.plist(0),
                                                     .EndPoint = cd.PtFollows}
         drwObj.AddDrawElement(drwElement2)
      End If
   End Sub

   ''' <summary>
   ''' Three curve points form one CURVE element from the first point through the second to the
   ''' third; the preceding and following points are not used.
   ''' </summary>
   Private Sub ProcessThreePointCurve(cd As CurveData, ByVal drwObj As DrawObject)
      Dim drwElement As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.CURVE,
                                                 .StartPoint = cd.plist(0),
                                                 .CenterPoint = cd.plist(1),
                                                 .EndPoint = cd.plist(2)}
      drwObj.AddDrawElement(drwElement)
   End Sub

   ''' <summary>
   ''' Four or more curve points form one CURVES element spanning from the preceding point to the
   ''' following point, with every run point added in order.
   ''' </summary>
   Private Sub ProcessMultiPointCurve(cd As CurveData, ByVal drwobj As DrawObject)
      Dim drwElement As New DrawingElement With {.DrawElementType = DrawingElement.ElementType.CURVES,
                                                 .StartPoint = cd.PtPrecedes,
                                                 .EndPoint = cd.PtFollows}
      'All the points on the curve
      For Each p1 As DrawPoint In cd.plist
         drwElement.AddDrawPoint(p1)
      Next
      drwobj.AddDrawElement(drwElement)
   End Sub

   ''' <summary>
   ''' Walks the chain from index 0, joining consecutive POINT points with LINE elements and handing
   ''' each run of CURVE points to ProcessCurvePoints; points of any other geometry type are skipped
   ''' without moving PrevPoint. Adds drwObj to the plan view only if it received at least one
   ''' element and returns its index, and otherwise returns -1.
   ''' </summary>
   Private Function ProcessChainPoints(ByVal plist As List(Of DrawPoint), drwObj As DrawObject) As Integer
      Dim PrevPoint As DrawPoint = Nothing
      Dim CurPoint As DrawPoint = Nothing
      'always starts at index 0.
      For index As Integer = 0 To plist.Count - 1
         If plist(index).PointGeometry = DrawPoint.PointType.POINT Then
            'need to be line because the last type was point
            If PrevPoint Is Nothing Then
               'must be the first point
               PrevPoint = plist(index)
            Else
               'currentpoint really is current
               CurPoint = plist(index)
               Dim drwElement = New DrawingElement With {.DrawElementType = DrawingElement.ElementType.LINE,
                                                         .StartPoint = PrevPoint,
                                                         .EndPoint = CurPoint}
               drwObj.AddDrawElement(drwElement)
               PrevPoint = CurPoint
            End If
         ElseIf plist(index).PointGeometry = DrawPoint.PointType.CURVE Then
            'curve is being processed currently
            Dim drwElement As DrawingElement
            'need to draw a line from prevpoint to this point
            If PrevPoint IsNot Nothing Then
               drwElement = New DrawingElement With {.DrawElementType = DrawingElement.ElementType.LINE,
                                                     .StartPoint = PrevPoint,
                                                     .EndPoint = plist(index)}
               drwObj.AddDrawElement(drwElement)
            End If
            'process the curve and return the last curve point index
            index = ProcessCurvePoints(plist, index, PrevPoint, drwObj)
            PrevPoint = plist(index)
         End If
      Next
      If drwObj.Elements.Count > 0 Then
         Return frmMain.GraphicsPlanePlanView.AddDrawingObject(drwObj)
      End If
      Return -1
   End Function

   ''' <summary>
   ''' Draws a polyline from the preceding point, when present, through each curve point in order;
   ''' the following point is not joined.
   ''' </summary>
   Private Sub JustDrawLines(cd As CurveData, ByVal drwObj As DrawObject)
      Dim PrevPoint As DrawPoint = cd.PtPrecedes
      For index As Integer = 0 To cd.plist.Count - 1
         If PrevPoint IsNot Nothing Then
            Dim drwElement = New DrawingElement With {.DrawElementType = DrawingElement.ElementType.LINE,
                                                      .StartPoint = PrevPoint,
                                                      .EndPoint = cd.plist(index)}
            drwObj.AddDrawElement(drwElement)
         End If
         PrevPoint = cd.plist(index)
      Next
   End Sub

End Module
