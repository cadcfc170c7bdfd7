' Builds and queries template components in a prototype components collection. Create_Component
' starts from a clone of the transition component found for the source classCategoryComponent. It
' copies over only the source attributes that are not Nothing, and passes stripping and
' superelevation options through the Set helpers. It then appends the result at the end of the
' collection, so components keep the order in which they are created. The two slope functions find
' the component named as the source's parent. They attach a custom slope constraint to its start
' or end vertex in the owner's constraint set and return the constraint's X value, or -1 when no
' component carries that name.
Imports System
Imports Microsoft.VisualBasic
Imports System.Linq
Imports Bentley.InRoads.Civil.DesignStandards
Imports QuaroLia.classConversionRules

Namespace ProtoTypeComponent

    Partial Public Class ProtoTypeComponent_ProtoXML

        ''' <summary>
        ''' Only source fields that are not Nothing overwrite the clone, so a Nothing field keeps
        ''' whatever value the cloned component already had.
        ''' </summary>
        Private Sub Create_Component(ByVal Component As classCategoryComponent, ByVal objComponents As Components, Optional ByVal parentComponentName As String = Nothing)
            Dim objNewComponent As Component = Nothing
            Dim objDefaultComponent As Component = Nothing
            Dim objTransitionComponent As Component = Nothing

            Dim last_component_index As Integer

            ' Find the transition component, if we do not find a transition component, use the end condition component.
            ' If we can not find a default component, use the component.
            ' In theory, there should always be a default component.


            With CType(Component, classCategoryComponent)
                ' The transition component found for this source is what gets cloned as the new
                ' component's starting point.
                objTransitionComponent = Find_Transition_Component(Component, objComponents)

                If Not objTransitionComponent Is Nothing Then objNewComponent = objTransitionComponent.Clone(objNewComponent)

                If objNewComponent Is Nothing Then
                    objNewComponent = objDefaultComponent.Clone(objNewComponent)
                End If

                ' Setting the parent Component Name.
                If Not Component.parentComponentName Is Nothing Then
                    objNewComponent.ParentComponentName = Component.parentComponentName
                End If

                ' Name and Description.
                If Not Component.name Is Nothing Then objNewComponent.Name = Component.name
                If Not Component.description Is Nothing Then objNewComponent.Description = Component.description

                ' The material name is resolved to a material object through
                ' Find_ProtoType_Material, searching with the kind "Surface" against the
                ' collection's owner.
                If Not Component.materialName Is Nothing Then objNewComponent.Material = Find_ProtoType_Material(Component.materialName, "Surface", objComponents.Owner)

                If Not Component.strippingComponentDepth Is Nothing Then objNewComponent.StrippingComponentDepth = Component.strippingComponentDepth
                If Not Component.strippingComponentDepthLabel Is Nothing Then objNewComponent.StrippingComponentDepthLabel = Component.strippingComponentDepthLabel
                If Not Component.strippingSurfaceDepth Is Nothing Then objNewComponent.StrippingSurfaceDepth = Component.strippingSurfaceDepth
                If Not Component.strippingSurfaceDepthLabel Is Nothing Then objNewComponent.StrippingSurfaceDepthLabel = Component.strippingSurfaceDepthLabel

                If Not Component.strippingTopOption Is Nothing Then SetStrippingTopOption(objNewComponent, Component.strippingTopOption)
                If Not Component.strippingBottomOption Is Nothing Then SetStrippingBottomOption(objNewComponent, Component.strippingBottomOption)
                ' The stripping surface is looked up by name in the shared
                ' CogoWorkStructureFeatureDefinition's Surfaces, so that definition must be set
                ' before this method runs.
                If Not Component.strippingSurface Is Nothing Then objNewComponent.StrippingSurface = CogoWorkStructureFeatureDefinition.Surfaces.Item(Component.strippingSurface)

                If Not Component.superPivot Is Nothing Then SetSuperPivot(objNewComponent, Component.superPivot)
                If Not Component.superInitialSlope Is Nothing Then SetSuperInitialSlope(objNewComponent, Component.superInitialSlope)
                ' The offset value is what sets the point order on the new component, through
                ' SetSuperPointOrder.
                If Not Component.superPointOffset Is Nothing Then SetSuperPointOrder(objNewComponent, Component.superPointOffset)
                If Not Component.superTurnType Is Nothing Then SetSuperTurnType(objNewComponent, Component.superTurnType)

                If Not Component.superIsAuxiliary Is Nothing Then objNewComponent.SuperIsAuxiliary = Component.superIsAuxiliary
                If Not Component.superTransitionType Is Nothing Then SetSuperTransitionType(objNewComponent, Component.superTransitionType)

                ' Storing a non-linear length also turns UseSuperNonLinearLength on, so any
                ' component given this value always has the flag set.
                If Not Component.superNonLinearLength Is Nothing Then
                    SetSuperNonLinearLength(objNewComponent, Component.superNonLinearLength)
                    objNewComponent.UseSuperNonLinearLength = True
                End If

                ' Handle the null closed attributes.
                ' An ITL null closed attribute needs to be closed.
                If Component.isClosed Is Nothing Then Component.isClosed = "true"

                ' Because a missing isClosed was just defaulted to "true", ClosedFlag is always
                ' set here, and the default is written onto Component itself. Convert.ToBoolean
                ' accepts only true/false text in any case: "True" gives True, while "yes" throws
                ' a FormatException.
                If Not Component.isClosed Is Nothing Then objNewComponent.ClosedFlag = Convert.ToBoolean(Component.isClosed)
                If Not Component.type Is Nothing Then objNewComponent.ComponentType = Component.type
                If Not Component.excludeFromTriangulation Is Nothing Then objNewComponent.ExcludeFromTriangulation = Component.excludeFromTriangulation

                ' Insert new components in the last position which is constantly changing,
                ' So get the last index everytime.
                last_component_index = objComponents.Count

                ' Add the components one at a time to the comonents collection.
                objComponents.Insert(last_component_index, objNewComponent)

            End With

            objNewComponent = Nothing

        End Sub

        '*****************************************************************************************************************************************************************
        '  Function to get the slope in a super transition when the slope is located in one of the components.
        '*****************************************************************************************************************************************************************
        Private Function getSuperComponentSlope(ByVal Component As classCategoryComponent, ByVal objComponents As Components) As Double

            ' Scans in collection order and uses the first component whose Name equals the
            ' source's parentComponentName.
            For Each objComponent As Component In objComponents

                If objComponent.Name = Component.parentComponentName Then
                    Dim slope, Y, X As Double
                    getSuperComponentSlope = 0.0

                    ' Each call adds a new constraint to the owner's constraints, named after the
                    ' parent (e.g. "slope to component Lane" for parent Lane) and anchored at the
                    ' parent's start vertex.
                    Dim slopeConstraint = objComponents.Owner.Constraints.AddCustom2DAxisDistanceSlope("slope to component " & Component.parentComponentName, objComponent.VertexStartPoint)
                    ' GetValue fills both X and Y; only X is returned as the slope, and Y is
                    ' discarded.
                    Call slopeConstraint.GetValue(X, Y)
                    slope = X
                    getSuperComponentSlope = slope

                    Exit Function

                End If

            Next

            ' Reached only when no component name matched, so -1 marks a missing parent.
            getSuperComponentSlope = -1

        End Function

        Private Function getSuperOutsideSlope(ByVal Component As classCategoryComponent, ByVal objComponents As Components) As Double

            For Each objComponent As Component In objComponents

                If objComponent.Name = Component.parentComponentName Then
                    Dim slope, Y, X As Double
                    getSuperOutsideSlope = 0.0

                    ' Same lookup as getSuperComponentSlope, but the constraint is anchored at the
                    ' parent's end vertex instead of its start vertex.
                    Dim slopeConstraint = objComponents.Owner.Constraints.AddCustom2DAxisDistanceSlope("slope to component " & Component.parentComponentName, objComponent.VertexEndPoint)
                    Call slopeConstraint.GetValue(X, Y)
                    slope = X
                    getSuperOutsideSlope = slope

                    Exit Function

                End If

            Next

            ' -1 again means no component carried the parent name.
            getSuperOutsideSlope = -1

        End Function

    End Class
End Namespace
