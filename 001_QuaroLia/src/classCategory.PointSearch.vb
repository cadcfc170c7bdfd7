' Searches the alignment project for an existing element that corresponds to a template point. The
' first match is recorded in the supplied classFindResult, and each attempt is logged through
' SendMessage. Find_COGO_Point matches COGO points on the template feature code attribute and then
' on the point's text value. Find_Hidden_Striping_Line matches horizontal alignments on the
' feature code and the ID_TEMPLATE_POINT attribute, and keeps one only if it is a hidden stripping
' line. Both return False for a Nothing point and leave emFound untouched when nothing matches.
Imports System.Drawing.ColorTranslator
Imports Bentley.MicroStation.ConstraintSolver
Imports Bentley.MicroStation.DgnElementSets
Imports Bentley.MicroStation.Elements
Imports Bentley.MicroStation.InteropServices
Imports System.ComponentModel
Imports Bentley.MicroStation.Styler
Imports Bentley.Serialization
Imports Bentley.InRoads.Civil.Cogo
Imports Bentley.InRoads.Civil.DesignStandards
Imports Bentley.MicroStation

Partial Public Class classCategory

    Private Function Find_COGO_Point(ByVal IRD_Point As classPoint, ByVal emFound As classFindResult) As Boolean

        If IRD_Point Is Nothing Then Return False

        SendMessage("Attempting to find Template Point - " & IRD_Point.name)

        For Each MSElement In AlignmentProject.GetCogoPoints(ElementId.Default).Fetch

            ' The feature code is checked before the name, so a point with the right name but a
            ' different feature code is skipped.
            If Not IRD_Point.featureName = MSElement.GetStringValue(ConversionRules.TemplateFeatureCode) Then Continue For
            If IRD_Point.name = MSElement.TextValue Then
                emFound.Found = True
                emFound.MSElement = MSElement
                SendMessage("Point found - " & IRD_Point.name)
                Return True
            End If

        Next

        SendMessage("Can not locate GeoPak Template Point - " & IRD_Point.name)

        Return False

    End Function

    Private Function Find_Hidden_Striping_Line(ByVal IRD_Point As classPoint, ByVal Levels() As classMapLevel, ByVal emFound As classFindResult) As Boolean

        If IRD_Point Is Nothing Then Return False

        SendMessage("Attempting to find Hidden Striping Line that matches Template Point - " & IRD_Point.name)

        For Each MSElement In AlignmentProject.GetHorizontalAlignments().Fetch()

            If IRD_Point.featureName <> MSElement.GetStringValue(ConversionRules.TemplateFeatureCode) Then Continue For
            If IRD_Point.name <> MSElement.GetStringValue("ID_TEMPLATE_POINT") Then Continue For

            ' Can come anywhere. No Particular Level.

            Dim ID_Description As String = MSElement.Description()
            ' The hidden-line test runs only after both attribute checks pass.
            If Not classMapFeature.IsHiddenStrippingLine(MSElement.HorizontalAlignment) Then Continue For

            emFound.Found = True
            emFound.MSElement = MSElement
            SendMessage("Hidden Striping Line found - " & MSElement.Description)

            Return True

        Next

        Return False

    End Function

End Class
