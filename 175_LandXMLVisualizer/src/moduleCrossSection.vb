''' <summary>
''' Builds two new drawing objects for one cross section, a design object and a section object, and
''' returns them in an ArrayList in that order. Sections is a space-separated string whose first
''' token is the station and whose remaining tokens are indices of drawing objects in the section
''' view, e.g. "105.5 3 7". Elements of objects typed CrossSectionDesign are copied with both Y
''' coordinates raised by the profile elevation at that station when the set-elevation checkbox is
''' ticked, and by 0 otherwise. Because those elements are new objects, the originals in the view
''' keep their coordinates. Elements of any other object are added unchanged to the section object.
''' </summary>
Module moduleCrossSection

   Public Function SetCrossSectionElevation(ByVal Sections As String) As ArrayList
      'Sections is the list of sections to set the elevation for

      'Sets the elevation for a cross section design or cross section view,
      'Clones the cross section design for an existing cross section so the
      'correct elevation can be set
      Dim segInfoList As New ArrayList
      Dim F, SectionNums() As String
      Dim dObj As DrawObject

      Dim d1 As New DrawObject With {.Show = True, .GeomType = Styles.CrossSectionDesign.ToString}
      Dim dCS As DrawObject = d1
      segInfoList.Add(dCS)
      Dim d2 As New DrawObject With {.Show = True, .GeomType = Styles.CrossSection.ToString}
      Dim dCDS As DrawObject = d2
      segInfoList.Add(dCDS)
      SectionNums = Split(Trim(Sections))
      dObj = Nothing
      Dim getFirst As Boolean = True
      Dim curStation As Double = 0
      For Each F In SectionNums
         If getFirst Then
            getFirst = False
            curStation = Convert.ToDouble(F)
         Else
            dObj = frmMain.GraphicsPlaneSectionView.GetDrawObjectAt(Convert.ToInt32(F))
            If dObj.GeomType = Styles.CrossSectionDesign.ToString Then
               For Each curElement As DrawingElement In dObj.Elements
                  Dim E As Double = 0
                  If frmMain.CheckBoxSetElevation.Checked = True Then
                     E = getElevationAtStation(curStation, CurrentProfileElementData)
                  End If

                  Dim newElement As New DrawingElement With {.DrawElementType = curElement.DrawElementType,
                                                             .StartPoint = New DrawPoint(curElement.StartPoint.XCoordinate, curElement.StartPoint.YCoordinate + E),
                                                             .EndPoint = New DrawPoint(curElement.EndPoint.XCoordinate, curElement.EndPoint.YCoordinate + E)}
                  dCS.AddDrawElement(newElement)
               Next
            Else
               For Each curElement As DrawingElement In dObj.Elements
                  dCDS.AddDrawElement(curElement)
               Next
            End If
         End If
      Next
      Return segInfoList
   End Function

End Module
