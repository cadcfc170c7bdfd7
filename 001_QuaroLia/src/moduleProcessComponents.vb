Imports Bentley.DGNplatformNET
Imports Bentley.MstnPlatformNET
Imports Bentley.DGNplatformNET.Elements
Imports Bentley.InRoads.Civil
Imports System.Windows.Forms
Imports Bentley.Interop.MicroStationDGN
Imports Bentley.GeometryNET
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System.Math


Module moduleProcessComponents

    Sub ProcessComponent(Component As Object, cp As String)

        Dim CheckConversions As Boolean
        Dim doAddLine As Boolean
        Dim NewSubItem As ListViewItem.ListViewSubItem

        Dim MaterialDef As classConversionRules.classDefaultMaterial
        Dim StyleConstraintDef As classConversionRules.classDefaultStyleConstraintName = Nothing
        MaterialDef = Nothing
        CheckConversions = False

        Dim MaterialSkipped As Boolean
        MaterialSkipped = False

        'see if the material is one that we can convert
        If Not Component.material Is Nothing Then
            ' Returns Nothing when no rule covers this material.
            MaterialDef = ConversionRules.getComponentMaterial(Component.material)

            If MaterialDef Is Nothing Then
                'if it is nothing and its not blank, then its not a material we changed to or are going to change to
                If Component.material <> "" Then
                    'stays as not converted
                    If AppProperties.Form.ComboBoxMaterialsConverted.Items.Contains(Component.material) Then
                        ' The material has no rule but is already a new-standard value. This still
                        ' lists the component as a change and keeps it out of the material warning
                        ' below.
                        MaterialSkipped = True 'skip this one as the material wont get converted and cant be converted
                    End If
                End If
            End If
        End If

        If Not Component.EndConditionTarget Is Nothing Then
            ' Only the first end condition target is read and converted.
            If Not Component.EndConditionTarget(0).targetName Is Nothing Then
                StyleConstraintDef = ConversionRules.getPointStyleConstraintName(Component.EndConditionTarget(0).targetName)

                If StyleConstraintDef Is Nothing Then
                    If Not Component.EndConditionTarget Is Nothing Then
                        If Component.EndConditionTarget(0).targetName <> "" Then
                            If AppProperties.Form.ComboBoxEndConditionTargetConverted.Items.Contains(Component.EndConditionTarget(0).targetName) Then
                                CheckConversions = True 'marks that the ens condition target is already converted and dosnt need changed
                                'dont add items to component exceptions that are ignored becuase their converted state is not something we are still looking for and the component is not needing anything done to it.
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' A component with no end condition target is listed as a change and raises no end
            ' condition warning. A warning can still come from its material.
            CheckConversions = True
        End If


        ' A component is listed when something was converted, or when its target or material
        ' already matches the new standard.
        If MaterialDef Is Nothing = False Or StyleConstraintDef Is Nothing = False Or CheckConversions = True Or MaterialSkipped = True Then 'only converting materials and end target conditions
            'add the item to the changes list
            Dim ChangesListViewItem As ListViewItem
            ChangesListViewItem = AppProperties.Form.ListViewChangeList.Items.Add(Component.name)

            ' Without this, the per-sub-item ForeColor set below is ignored and the item's own
            ' colour is used.
            ChangesListViewItem.UseItemStyleForSubItems = False

            ' The change-list columns are fixed: name, two blanks, old and new end condition
            ' target, old and new material, type, then cp. Each branch below must add exactly two
            ' sub-items for its pair, or every later column shifts.
            ChangesListViewItem.SubItems.Add("")
            ChangesListViewItem.SubItems.Add("")


            If Not StyleConstraintDef Is Nothing Then
                ChangesListViewItem.SubItems.Add(StyleConstraintDef.FDOTSS2StyleConstraintName)
                ChangesListViewItem.SubItems.Add(StyleConstraintDef.FDOTSS3StyleConstraintName)

                'update the component
                Component.EndConditionTarget(0).targetName = StyleConstraintDef.FDOTSS3StyleConstraintName
            Else 'add the unconverted item
                If Not Component.EndConditionTarget Is Nothing Then
                    If Component.EndConditionTarget(0).targetName <> "" Then
                        If AppProperties.Form.ComboBoxEndConditionTargetConverted.Items.Contains(Component.EndConditionTarget(0).targetName) Then
                            NewSubItem = ChangesListViewItem.SubItems.Add(Component.EndConditionTarget(0).targetName)
                        Else
                            NewSubItem = ChangesListViewItem.SubItems.Add(Component.EndConditionTarget(0).targetName)
                            ' Goldenrod marks a value that has no rule and is not in the
                            ' new-standard list, so the user must review it.
                            NewSubItem.ForeColor = Color.Goldenrod
                        End If
                    Else
                        ChangesListViewItem.SubItems.Add("")
                    End If
                Else
                    ChangesListViewItem.SubItems.Add("")
                End If

                ChangesListViewItem.SubItems.Add("")
            End If
            If Not MaterialDef Is Nothing Then
                ChangesListViewItem.SubItems.Add(MaterialDef.FDOTSS2Material)
                ChangesListViewItem.SubItems.Add(MaterialDef.FDOTSS3Material)

                'update the component
                Component.material = MaterialDef.FDOTSS3Material
            Else 'ADD THE UNCONVERTED BUT KNOWN ITEM
                If Component.material <> "" Then
                    If AppProperties.Form.ComboBoxMaterialsConverted.Items.Contains(Component.material) = False Then
                        NewSubItem = ChangesListViewItem.SubItems.Add(Component.material)
                        NewSubItem.ForeColor = Color.Goldenrod
                    Else
                        NewSubItem = ChangesListViewItem.SubItems.Add(Component.material)
                    End If

                Else
                    ChangesListViewItem.SubItems.Add("")
                End If

                ChangesListViewItem.SubItems.Add("")
            End If
            ChangesListViewItem.SubItems.Add("Component")
            ChangesListViewItem.SubItems.Add(cp)

            ChangesListViewItem.Tag = Component

        End If


        'add the end condition target warning is needed
        doAddLine = False
        ' Warn on the material only when it is non-blank, has no rule and is not already a
        ' new-standard value.
        If MaterialDef Is Nothing And MaterialSkipped = False Then
            If Component.material <> "" Then
                If Not AppProperties.Form.ComboBoxMaterialsConverted.Items.Contains(Component.material) Then
                    doAddLine = True
                End If
            End If
        End If
        ' This also fires when the first target has no name, since CheckConversions stays False in
        ' that case.
        If StyleConstraintDef Is Nothing And CheckConversions = False Then
            doAddLine = True
        End If

        'Add to component exceptions if it is needed
        If doAddLine = True Then
            'it was not one of our style constraint endcondtition targets in 2009 and 3.0
            'report it as something to check
            Dim ComponentExceptionItem As ListViewItem
            ComponentExceptionItem = AppProperties.Form.ListViewComponentExceptions.Items.Add(Component.name)
            ComponentExceptionItem.UseItemStyleForSubItems = False
            ComponentExceptionItem.Tag = Component
            If Component.EndConditionTarget Is Nothing Then 'no endcondtiontarget
                ComponentExceptionItem.UseItemStyleForSubItems = False
                NewSubItem = ComponentExceptionItem.SubItems.Add(My.Resources.EndConditionNotDefined)
            Else
                ' Green means the target is already converted, so this row was raised by the
                ' material alone.
                If Component.EndConditionTarget(0).targetName <> "" AndAlso AppProperties.Form.ComboBoxEndConditionTargetConverted.Items.Contains(Component.EndConditionTarget(0).targetName) Then
                    NewSubItem = ComponentExceptionItem.SubItems.Add(Component.EndConditionTarget(0).targetName)
                    NewSubItem.ForeColor = Color.Green
                Else
                    NewSubItem = ComponentExceptionItem.SubItems.Add(Component.EndConditionTarget(0).targetName)
                    NewSubItem.ForeColor = Color.Goldenrod
                End If
            End If

            'now add the material to component exceptions if it is not converted or being converted)
            If MaterialDef Is Nothing Then
                'add it if the material is not already in the upgraded list (green)
                If Component.material <> "" Then
                    If AppProperties.Form.ComboBoxMaterialsConverted.Items.Contains(Component.material) = False Then

                        NewSubItem = ComponentExceptionItem.SubItems.Add(Component.material)
                        NewSubItem.ForeColor = Color.Goldenrod
                    Else
                        NewSubItem = ComponentExceptionItem.SubItems.Add(Component.material)
                        NewSubItem.ForeColor = Color.Green
                    End If
                Else
                    ComponentExceptionItem.SubItems.Add("")
                End If
            Else
                ' The material was already replaced with its new-standard value above, so this
                ' shows the converted material, in green.
                NewSubItem = ComponentExceptionItem.SubItems.Add(Component.material)
                NewSubItem.ForeColor = Color.Green
            End If
            ' Exception columns are name, end condition target, material, then cp.
            ComponentExceptionItem.SubItems.Add(cp)

        End If

    End Sub

End Module
