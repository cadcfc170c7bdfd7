' Applies component overrides from the conversion rules to template components.
' Convert_Component_Overrides runs a front override for every ITL template, and a back override
' when any ID template carries component overrides. Each override picks the first entry whose
' template code matches the configured one and hands its name, material and display expression to
' SCP_Override. SCP_Override locates the matching COGO element and the component's point or
' feature group. Update_COGO_Component then clones the template's component of that name, overlays
' the override's set values, and writes the result into the prototype component of
' CogoWorkStructureFeatureDefinition, which it saves and clears. With Option Compare Text, the =
' and <> string tests in this file ignore case, so a template code "abc" matches "ABC".
Option Compare Text

Imports Bentley.MicroStation.ConstraintSolver
Imports Bentley.MicroStation.DgnElementSets
Imports Bentley.MicroStation.Elements
Imports Bentley.MicroStation.InteropServices
Imports System.ComponentModel
Imports Bentley.MicroStation.Styler
Imports Bentley.Serialization
Imports System.Linq
Imports Bentley.Geometry.SymbolicComputation
Imports Bentley.MicroStation


Partial Public Class classCategory

    Sub Convert_Component_Overrides()

        If ConversionRules.ITL.Templates Is Nothing Then Exit Sub

        For Each ITL_Template In ConversionRules.ITL.Templates

            SendMessage("Component Override For - " & ITL_Template.Code)
            Call SCP_Front_Override(ITL_Template)

            ' No Structure Components On Back of curb.
            SendMessage("Component Override For - SCP")

            ' Without ID templates, only the front override is applied for this template.
            If ConversionRules.ID.Templates Is Nothing Then Continue For

            ' The loop only asks whether any ID template has component overrides. On the first one
            ' found, the back override runs once for this ITL template and the scan stops; which
            ' ID template it was does not change what SCP_Back_Override does.
            For int_x As Integer = 0 To ConversionRules.ID.Templates.Templates.Length - 1

                If Not ConversionRules.ID.Templates.Templates(int_x).ComponentOverrides Is Nothing Then

                    SendMessage("Component Override For - " & ITL_Template.Code & " - " & ConversionRules.ID.Templates.Templates(int_x).Code)

                    Call SCP_Back_Override(ITL_Template)
                    Exit For
                End If
            Next
        Next

    End Sub

    Private Sub SCP_Front_Override(ByRef ITL_Template As classCategoryTemplate)

        Dim emFound As Boolean = False
        Dim ID_Component_Name As String = Nothing

        Dim ComponentData As New classCategoryComponent

        ' The inner scan never looks at ITL_Component, so each pass repeats the same search. The
        ' outcome is the first override whose template code matches ConversionRules.TemplateCode,
        ' and nothing happens if the template has no components or no override matches.
        For Each ITL_Component In ITL_Template.Component.Values

            emFound = False

            ComponentData = New classCategoryComponent

            If ConversionRules.Component_Overrides Is Nothing Then Continue For

            For Each Component_Override As classComponentOverride In ConversionRules.Component_Overrides.Values

                If ConversionRules.TemplateCode <> Component_Override.TemplateCode Then Continue For

                emFound = True

                ID_Component_Name = Component_Override.Component_Name

                ComponentData.name = Component_Override.Component_Name
                ComponentData.materialName = Component_Override.materialName
                ComponentData.displayExpression = Component_Override.displayExpression

                Exit For
            Next

            If emFound = True Then Exit For

        Next

        ' Only a matching override reaches SCP_Override; otherwise the template is left as it is.
        If emFound = False Then Exit Sub

        Call SCP_Override(ITL_Template, ComponentData, "")

    End Sub

    Private Function SCP_Back_Override(ByRef ITL_Template As classCategoryTemplate) As Boolean

        Dim emFound As Boolean = False

        Dim ComponentData As New classCategoryComponent

        ' Same search as SCP_Front_Override, but over ConversionRules.ID.Component_Overrides,
        ' matched against ConversionRules.ID.TemplateCode.
        For Each ITL_Component In ITL_Template.Component.Values
            emFound = False
            ComponentData = New classCategoryComponent

            If ConversionRules.ID.Component_Overrides Is Nothing Then Continue For

            For Each ID_Component_Override As classComponentOverride In ConversionRules.ID.Component_Overrides.Values

                If ConversionRules.ID.TemplateCode <> ID_Component_Override.TemplateCode Then Continue For

                emFound = True

                ComponentData.name = ID_Component_Override.Component_Name
                ComponentData.materialName = ID_Component_Override.materialName
                ComponentData.displayExpression = ID_Component_Override.displayExpression

                Exit For
            Next
            If emFound = True Then Exit For
        Next

        If emFound = True Then Call SCP_Override(ITL_Template, ComponentData, "")

    End Function

    Private Function SCP_Override(ByVal ITL_Template As classCategoryTemplate, ByVal Override As classCategoryComponent, Optional ByVal ID_Template_Code As String = Nothing) As Boolean

        Dim emFound As New classFindResult
        Dim _MSElement As MSElement = Nothing
        Dim ComponentData As New classCategoryComponent

        Dim materialNameParentComponent As String

        Dim ID_TemplateCode As String


        ' Only a Nothing argument falls back to the configured ConversionRules.TemplateCode; any
        ' other string is used as the template code for the searches below.
        If ID_Template_Code Is Nothing Then
            ID_TemplateCode = ConversionRules.TemplateCode
        Else
            ID_TemplateCode = ID_Template_Code
        End If

        ' The element is found by the override's component name within this template and code.
        ' Without it there is nothing to update, so the method stops with False.
        If Find_COGO_Element(Override.name, ITL_Template, ID_TemplateCode, emFound) Then
            _MSElement = emFound.MSElement

            InRoadsData.LocateMSElement(_MSElement)
            ' The log reads the element's first calculator group, so a located element is expected
            ' to belong to at least one.
            SendMessage("Component Overrides Found in - " & _MSElement.CalculatorGroup(0).Name)
        Else
            SendMessage("Can not locate feature definition for - " & Override.name)
            Return False
        End If

        ' The override's material is saved before the searches and put back onto ComponentData
        ' just before the update, whatever the point and feature-group searches leave in it.
        materialNameParentComponent = Override.materialName
        Override.Name_Parent_Component_Link = emFound.NameParentComponentLink(Override.name)

        ComponentData = Override

        ' A template point match is tried first. A feature-group match is the fallback and marks
        ' the component DoNotCreate; if neither matches, the override is not applied.
        If Find_COGO_Point(ComponentData, emFound, False) Then

            _MSElement = emFound.MSElement
            InRoadsData.LocateMSElement(_MSElement)

        ElseIf Find_Components_In_Feature_Group(ComponentData, emFound, ITL_Template, ID_TemplateCode, True) Then
            ComponentData.DoNotCreate = True
            _MSElement = emFound.MSElement

        Else
            Return False
        End If

        If ComponentData Is Nothing Then Return False

        ComponentData.materialName = materialNameParentComponent

        ' True is returned once either search matched; the element Update_COGO_Component returns,
        ' including Nothing, does not change the result.
        _MSElement = Update_COGO_Component(ComponentData, ITL_Template, _MSElement)

        Return True

    End Function

    Private Function Update_COGO_Component(ByVal Component As classCategoryComponent, ByVal ITL_Template As classCategoryTemplate, ByVal MSElement As MSElement) As MSElement

        Dim ITL_Component As classCategoryComponent = Nothing
        Dim IRD_Component As classCategoryComponent = Nothing

        ' The override applies only when the template already has a component of that name; its
        ' clone is the base that the override's values are laid over.
        If ITL_Template.Component.Contains(Component.name) Then
            ITL_Component = ITL_Template.Component.Item(Component.name)
            IRD_Component = ITL_Component.Clone
        End If

        If IRD_Component Is Nothing Then
            SendMessage("Unable to Create - " & Component.name)
            Return Nothing
        End If

        With IRD_Component

            ' Is Nothing skips only a missing value. The = Nothing tests below compare with the
            ' type's default value, so for a string field they also skip an empty string and keep
            ' the template's value.
            If Not Component.name Is Nothing Then .name = Component.name
            If Not Component.nameOverride Is Nothing Then .nameOverride = Component.nameOverride
            If Not Component.description Is Nothing Then .description = Component.description

            If Not Component.materialName Is Nothing Then .materialName = Component.materialName

            If Not Component.isClosed = Nothing Then .isClosed = Component.isClosed

            If Not Component.excludeFromTriangulation = Nothing Then .excludeFromTriangulation = Component.excludeFromTriangulation

            If Not Component.parentComponentName = Nothing Then .parentComponentName = Component.parentComponentName
            If Not Component.strippingComponentDepth = Nothing Then .strippingComponentDepth = Component.strippingComponentDepth
            If Not Component.strippingSurfaceDepth = Nothing Then .strippingSurfaceDepth = Component.strippingSurfaceDepth
            If Not Component.strippingComponentDepthLabel = Nothing Then .strippingComponentDepthLabel = Component.strippingComponentDepthLabel
            If Not Component.strippingSurfaceDepthLabel = Nothing Then .strippingSurfaceDepthLabel = Component.strippingSurfaceDepthLabel
            If Not Component.strippingTopOption = Nothing Then .strippingTopOption = Component.strippingTopOption
            If Not Component.strippingBottomOption = Nothing Then .strippingBottomOption = Component.strippingBottomOption
            If Not Component.strippingTypeRemoval = Nothing Then .strippingTypeRemoval = Component.strippingTypeRemoval
            If Not Component.strippingSurface = Nothing Then .strippingSurface = Component.strippingSurface
            If Not Component.superPoint = Nothing Then .superPoint = Component.superPoint
            If Not Component.superPivot = Nothing Then .superPivot = Component.superPivot
            If Not Component.superInitialSlope = Nothing Then .superInitialSlope = Component.superInitialSlope
            If Not Component.superPointOffset = Nothing Then .superPointOffset = Component.superPointOffset
            If Not Component.superTurnType = Nothing Then .superTurnType = Component.superTurnType

            If Not Component.alternateSurface = Nothing Then .alternateSurface = Component.alternateSurface
            If Not Component.superTransitionType = Nothing Then .superTransitionType = Component.superTransitionType

            If Not Component.superIsAuxiliary Is Nothing Then .superIsAuxiliary = Component.superIsAuxiliary
            If Not Component.superNonLinearLength = Nothing Then .superNonLinearLength = Component.superNonLinearLength

        End With

        Update_COGO_Component = Nothing

        Dim objPrototypeComponent As Bentley.InRoads.Civil.DesignStandards.Components

        ' With a located element, the shared definition's prototype component is rebuilt from
        ' IRD_Component through ProtoTypeComponent_ProtoXML and the definition is saved. Without
        ' one, the definition's feature element is returned instead.
        If Not MSElement Is Nothing Then
            objPrototypeComponent = CogoWorkStructureFeatureDefinition.Components.PrototypeComponent
            Dim ProtoType As ProtoTypeComponent.ProtoTypeComponent_ProtoXML = New ProtoTypeComponent.ProtoTypeComponent_ProtoXML(IRD_Component)
            Call ProtoType.Update_ProtoType_Component(objPrototypeComponent)
            CogoWorkStructureFeatureDefinition.Save()
            Update_COGO_Component = MSElement
        Else
            SendMessage("Updating Component Overrides")
            Update_COGO_Component = CogoWorkStructureFeatureDefinition.CogoFeatureElement
        End If

        ' The shared CogoWorkStructureFeatureDefinition is deselected and cleared on both paths,
        ' after the return value has been read from it, so any later call that needs it must set
        ' it again first.
        CogoWorkStructureFeatureDefinition.DeselectObject()
        CogoWorkStructureFeatureDefinition = Nothing

    End Function

End Class
