' Finds or prepares the elements behind a template's point strings. Find_COGO_PointString looks
' through horizontal alignments for one with the same name on a mapped level, and accepts only a
' finished stripping line. Convert_Template_PointStrings calls it for each point string and
' creates a new point string when nothing is found. When the match is a line string, it renames
' the element, sets its CLASS property, rewrites it and adds it to the project's named groups.
Imports System.Drawing.ColorTranslator
Imports Bentley.MicroStation.ConstraintSolver
Imports Bentley.MicroStation.DgnElementSets
Imports Bentley.MicroStation.Elements
Imports Bentley.MicroStation.InteropServices
Imports System.ComponentModel
Imports Bentley.MicroStation.Styler
Imports Bentley.Serialization
Imports Bentley.InRoads.Civil
Imports Bentley.InRoads.Civil.Cogo
Imports Bentley.InRoads.Civil.DesignStandards
Imports Bentley.MicroStation


Partial Public Class classCategory

    '********************************************************************************************************
    '        Function to find the IRD_Alignments and COGO Elements:
    '********************************************************************************************************

    Private Function Find_COGO_PointString(ByVal IRD_PointString As classPointString, ByVal Levels As classMapLevel(), ByVal emFound As classFindResult) As Boolean

        If IRD_PointString Is Nothing Then Return False

        SendMessage("Attempting to find Template Point String - " & IRD_PointString.name)

        For Each MSElement In AlignmentProject.GetHorizontalAlignments().Fetch()

            If IRD_PointString.name <> MSElement.Name Then Continue For
            ' The element's level attribute must be one that IsMapLevel finds in Levels; elements
            ' on other levels are ignored even when the name matches.
            If Not IsMapLevel(Levels, MSElement.GetStringValue(ConversionRules.LevelAttributeCode)) Then Continue For

            Dim ID_Description As String = MSElement.GetStringValue("ID_TEMPLATE")

            If classMapFeature.IsFinishedStrippingLine(MSElement.HorizontalAlignment) Then
                emFound.Found = True
                emFound.MSElement = MSElement
                SendMessage("Striping Line found - " & MSElement.Description)
                Return True
            End If

            ' A hidden stripping line with the right name is only reported and the search
            ' continues, so it never counts as a match.
            If classMapFeature.IsHiddenStrippingLine(MSElement.HorizontalAlignment) Then
                SendMessage("Hidden Striping Line Found.")
            End If

        Next

        SendMessage("Can not locate point string - " & IRD_PointString.name)

        Return False

    End Function

    Sub Convert_Template_PointStrings(ByVal ITL_Template As classCategoryTemplate)

        ' One classFindResult is reused for every point string. The Else branch runs only after
        ' Find_COGO_PointString returned True, which is exactly when it has just stored the
        ' current match, so an element left from an earlier point string is not read there.
        Dim emFound As New classFindResult

        SendMessage("Messing with Points at matchline level.")
        For Each ITL_PointString As classPointString In ITL_Template.PointStrings.Values
            SendMessage("PointString - " & ITL_PointString.name & " - " & ITL_PointString.featureName)

            If Not Find_COGO_PointString(ITL_PointString, ConversionRules.MapLevel, emFound) Then
                CreatePointString(ITL_PointString)
            Else
                ' The branch is chosen by the element type's name: only "LineString" is changed,
                ' and any other type is just reported.
                Select Case emFound.MSElement.MSElementType.ToString

                    Case Is = "LineString"

                        SendMessage("Changing LineString to PointString - " & emFound.MSElement.Name)

                        Dim ctrl_PointString As Bentley.Interop.MicroStationDGN.PointString = emFound.MSElement.GetDgnElement

                        ctrl_PointString.Property("Name") = ITL_PointString.name
                        ctrl_PointString.Property("CLASS") = 7

                        ' Rewrite stores the changed properties on the element before it is added
                        ' to the project's named groups.
                        ctrl_PointString.Rewrite()
                        Call AlignmentProject.NamedGroups.Add(ctrl_PointString)

                    Case Else
                        SendMessage("PointString - " & ITL_PointString.name & " has not been created.")
                End Select

            End If

        Next

    End Sub

End Class
