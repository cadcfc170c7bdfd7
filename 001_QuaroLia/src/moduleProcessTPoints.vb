''' <summary>
''' Converts one template point's style and style constraint name using the conversion rules, adds a
''' row to the change list when a style definition is found, and adds a row to the point exception
''' list for anything left unconverted. A definition is looked up first by point name and then by
''' mapping the point's current style through the default-style rules. The constraint name has its
''' own lookup. A found definition changes the point object in place, so the exception checks that
''' follow see the new style rather than the old one.
''' </summary>
Module moduleProcessTPoints
    ''' <summary>
    ''' Point is late bound, so its name, style and styleConstraintName are resolved at run time on
    ''' whatever object the caller passes.
    ''' </summary>
    Public Sub ProcessPoint(Point As Object, cp As String)
        Dim oPointStyleFeatureDefinition As classConversionRules.classPointStyleFeatureDefinition = Nothing
        Dim oDefaultStyleConstraintName As classConversionRules.classDefaultStyleConstraintName = Nothing
        Dim oListViewStyleSubitem As System.Windows.Forms.ListViewItem.ListViewSubItem
        Dim bConvertPointStyleConstraint As Boolean = False
        'ITL Point code is not as robust at it should be.  Only standard format is valid in points
        oPointStyleFeatureDefinition = moduleMain.ConversionRules.getPointStyleFeatureDefinition(Point.name)

        ' The flag marks a constraint name that still needs a rule, and it is read only by the
        ' exception check further down.
        If Point.styleConstraintName IsNot Nothing Then
            bConvertPointStyleConstraint = True
            oDefaultStyleConstraintName = moduleMain.ConversionRules.getPointStyleConstraintName(Point.styleConstraintName)
            ' A name with no rule that already appears among the converted constraint names is
            ' treated as already converted, so it raises no exception.
            If oDefaultStyleConstraintName Is Nothing And moduleMain.AppProperties.Form.ComboBoxStyleConstraintNamesConverted.Items.Contains(Point.styleConstraintName) Then
                bConvertPointStyleConstraint = False
            End If
        End If


        Dim oDefaultStyle As classConversionRules.classDefaultStyle
        ' This is the fallback when no rule exists for the point name. For example, a point with
        ' style A, which the default rules map to B, ends up with a definition of B.
        If oPointStyleFeatureDefinition Is Nothing Then
            If Point.style <> "" Then
                oDefaultStyle = moduleMain.ConversionRules.getDefaultStyle(Point.style)
                If Not oDefaultStyle Is Nothing Then
                    oPointStyleFeatureDefinition = New classConversionRules.classPointStyleFeatureDefinition()
                    oPointStyleFeatureDefinition.FeatureDefintion = oDefaultStyle.FDOTSS3Style
                End If
            End If
        End If
        'Point was converted
        If Not oPointStyleFeatureDefinition Is Nothing Then
            Dim oListViewChangeListItem As System.Windows.Forms.ListViewItem
            oListViewChangeListItem = moduleMain.AppProperties.Form.ListViewChangeList.Items.Add(Point.name)
            oListViewChangeListItem.UseItemStyleForSubItems = False
            oListViewChangeListItem.SubItems.Add(Point.style)
            ' The new-style column stays blank when the style would not change, so only real
            ' changes show a value.
            If Point.style <> oPointStyleFeatureDefinition.FeatureDefintion Then
                oListViewChangeListItem.SubItems.Add(oPointStyleFeatureDefinition.FeatureDefintion)
            Else
                oListViewChangeListItem.SubItems.Add("")
            End If
            ' From here on, Point.style holds the converted value.
            Point.style = Trim(oPointStyleFeatureDefinition.FeatureDefintion)
            ' Each branch adds two constraint cells, the old and the new name, so the later
            ' columns stay aligned.
            If Not oDefaultStyleConstraintName Is Nothing Then
                oListViewChangeListItem.SubItems.Add(Point.styleConstraintName)
                oListViewChangeListItem.SubItems.Add(oDefaultStyleConstraintName.FDOTSS3StyleConstraintName)
                Point.styleConstraintName = oDefaultStyleConstraintName.FDOTSS3StyleConstraintName
            Else
                If Point.styleConstraintName <> "" Then
                    ' An unmapped name that is not yet among the converted names is shown in
                    ' goldenrod as a warning.
                    If Not moduleMain.AppProperties.Form.ComboBoxStyleConstraintNamesConverted.Items.Contains(Point.styleConstraintName) Then
                        oListViewStyleSubitem = oListViewChangeListItem.SubItems.Add(Point.styleConstraintName)
                        oListViewStyleSubitem.ForeColor = Color.Goldenrod
                    Else
                        oListViewChangeListItem.SubItems.Add(Point.styleConstraintName)
                    End If
                Else
                    oListViewChangeListItem.SubItems.Add("")
                End If
                oListViewChangeListItem.SubItems.Add("")
            End If
            oListViewChangeListItem.SubItems.Add("")
            oListViewChangeListItem.SubItems.Add("")
            oListViewChangeListItem.SubItems.Add("Point")
            oListViewChangeListItem.SubItems.Add(cp)

            oListViewChangeListItem.Tag = Point
        End If
        'END OF POINT CONVERSIONS
        '-------------------------------------------------------------------------------------------------------------------------------------
        'BEGINNING OF EXCEPTION REPORTS - POINTS

        'Point Style exceptions 
        'Here we report those point names that have styles not attached to a point description
        Dim bException As Boolean = False
        ' A style exception needs all three of these: no definition from either lookup, a
        ' non-empty style, and a style not already among the converted feature definitions.
        If oPointStyleFeatureDefinition Is Nothing Then
            If (Point.style <> "") Then
                If Not moduleMain.AppProperties.Form.ComboBoxFeatureDefinitionsConverted.Items.Contains(Point.style) Then
                    bException = True
                End If
            End If
        End If


        'Point Style Constraint Name exceptions
        If oDefaultStyleConstraintName Is Nothing And bConvertPointStyleConstraint = True Then
            ' The point had a constraint name, no rule matched it, and it was not already
            ' converted.
            bException = True
        End If


        If bException = True Then
            Dim oListViewExceptionListItem As System.Windows.Forms.ListViewItem
            oListViewExceptionListItem = moduleMain.AppProperties.Form.ListViewPointExceptions.Items.Add(Point.name)

            oListViewExceptionListItem.UseItemStyleForSubItems = False
            oListViewExceptionListItem.Tag = Point
            ' The colour shows which part failed: goldenrod for a style with no definition, green
            ' for a converted style.
            If oPointStyleFeatureDefinition Is Nothing Then
                oListViewStyleSubitem = oListViewExceptionListItem.SubItems.Add(Trim(Point.style))
                oListViewStyleSubitem.ForeColor = Color.Goldenrod
            Else
                If (Point.style <> "") Then
                    oListViewStyleSubitem = oListViewExceptionListItem.SubItems.Add(Point.style)
                    oListViewStyleSubitem.ForeColor = Color.Green
                Else
                    oListViewStyleSubitem = oListViewExceptionListItem.SubItems.Add("")
                End If
            End If
            ' A blank unmapped constraint name gets an empty cell with no colour. A name that has
            ' a rule is shown in green.
            If oDefaultStyleConstraintName Is Nothing Then
                If Trim(Point.styleConstraintName) <> "" Then
                    oListViewStyleSubitem = oListViewExceptionListItem.SubItems.Add(Trim(Point.styleConstraintName))
                    oListViewStyleSubitem.ForeColor = Color.Goldenrod
                Else
                    oListViewExceptionListItem.SubItems.Add("")
                End If
            Else
                oListViewStyleSubitem = oListViewExceptionListItem.SubItems.Add(Trim(Point.styleConstraintName))
                oListViewStyleSubitem.ForeColor = Color.Green
            End If

            oListViewExceptionListItem.SubItems.Add(cp)
        End If
    End Sub
End Module
