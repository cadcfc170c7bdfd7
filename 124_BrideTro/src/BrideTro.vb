' Builds a closed barrier cross-section for a corridor subassembly on the SATemplate base.
' GetInputParametersImplement registers the Side, Slope and ShapeCodeHandrail parameters with
' defaults. DrawImplement reads them back from the same CorridorState, falling back to the
' defaults if a read throws. It then places ten points, each relative to the previous one, and
' mirrors the horizontal steps when Side is 1. Points 1 through 9 are joined into a closed loop of
' links that carries one shape.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil
Imports Autodesk.Civil.Runtime
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports ElsaNo
Imports ElsaNo.CodesSpecific
Imports Units = ElsaNo.GlobalVariables

Public Class BrideTro
    Inherits SATemplate

    Private Const SideDefault As Long = 0
    Private Const SlopeDefault As Long = 0
    ''' <summary>
    ''' Default for the handrail parameter; DrawImplement also appends this code to whatever
    ''' handrail code it reads, so the shape always carries it.
    ''' </summary>
    Dim ShapeCodeTrafficRailing As String = Codes.Barrier.Code

#Region "Properties"

    ''' <summary>
    ''' Side, Elevation and Offset are set only by the three-argument constructor; DrawImplement
    ''' uses its own local Side read from the corridor parameters.
    ''' </summary>
    Public Property Side As Long

    Private _elevation As Double
    Public Property Elevation() As Double
        Get
            Return _elevation
        End Get
        Set(ByVal value As Double)
            _elevation = value
        End Set
    End Property


    Private _offset As Double
    Public Property Offset() As Double
        Get
            Return _offset
        End Get
        Set(ByVal value As Double)
            _offset = value
        End Set
    End Property


    ''' <summary>
    '''  The corridor state for the calling corridor
    ''' </summary>
    ''' <value></value>
    ''' <returns>CorridorState</returns>
    ''' <remarks></remarks>
    Private _corridorState As CorridorState
    Public ReadOnly Property MyCorridorState() As CorridorState
        Get
            ' Fetched from the active Civil document on first read and cached for later reads.
            If _corridorState Is Nothing Then
                _corridorState = CivilApplication.ActiveDocument.CorridorState()
            End If
            Return _corridorState
        End Get
    End Property

    ''' <summary>
    '''  Holds any parameters that user added in the Data Shortcut case
    ''' </summary>
    ''' <value></value>
    ''' <returns>ParamLongCollection</returns>
    ''' <remarks></remarks>
    Private _paramsLong As ParamLongCollection
    Public Property ParamsLong() As ParamLongCollection
        Get
            ' Every read reloads the field from MyCorridorState, so a value stored through the
            ' setter is replaced on the next get.
            _paramsLong = MyCorridorState.ParamsLong
            Return _paramsLong
        End Get
        Set(ByVal value As ParamLongCollection)
            _paramsLong = value
        End Set
    End Property

#End Region

#Region "Constructors"


    Public Sub New()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal s As Long)
        Offset = x
        Elevation = y
        Side = s
    End Sub

#End Region

#Region "Overrides"


    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)

        ' Add any input parameters to be added, similar to:
        Dim myLongParams As ParamLongCollection = corridorState.ParamsLong
        Dim myDoubleParams As ParamDoubleCollection = corridorState.ParamsDouble
        Dim myStringParams As ParamStringCollection = corridorState.ParamsString

        ' These keys must match the ones DrawImplement reads back.
        myLongParams.Add("Side", SideDefault)
        myDoubleParams.Add("Slope", SlopeDefault)
        myStringParams.Add("ShapeCodeHandrail", ShapeCodeTrafficRailing)

    End Sub

    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        ' Get side out of parameter
        Dim Side As Long = 0
        Dim Slope As Double = 0
        ' Sign multiplier for horizontal steps: 1 by default, -1 when Side is 1, which mirrors the
        ' profile about offset 0.
        Dim relAlign As Double = 1

        Dim paramLong As ParamLongCollection = corridorState.ParamsLong
        Dim paramDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim paramString As ParamStringCollection = corridorState.ParamsString


        Try
            ' If a lookup throws, the value falls back to its default constant.
            Side = paramLong.Value("Side")
        Catch
            Side = SideDefault
        End Try

        Try
            Slope = paramDouble.Value("Slope")
        Catch
            Slope = SlopeDefault
        End Try

        Dim myShapeCode As String
        Try
            ' With the default parameter value, this yields the barrier code twice, joined by a
            ' comma.
            myShapeCode = paramString.Value("ShapeCodeHandrail") + "," + ShapeCodeTrafficRailing
        Catch ex As System.Exception
            myShapeCode = ShapeCodeTrafficRailing
        End Try

        If Side = 1 Then
            relAlign = -1
        End If

        Dim myPoints As PointCollection = corridorState.Points()
        Dim myLinks As LinkCollection = corridorState.Links()
        Dim myShapes As ShapeCollection = corridorState.Shapes()
        Dim apoints(0 To 9) As Point
        Dim links(0 To 8) As Link

        ' Calculate Offsets
        Dim slopeoffset = Slope * (Units.Inch1 + Units.HalfInch) * -1

        ' Draw
        apoints(0) = myPoints.Add(0, 0, Codes.Barrier.Code)
        ' Point 1 sits at -(Inch1+HalfInch)*relAlign and is lowered by slopeoffset. For example,
        ' Slope 2 gives elevation -2*(Inch1+HalfInch), and Side 1 turns the offset positive.
        apoints(1) = myPoints.Add(apoints(0).Offset - (Units.Inch1 + Units.HalfInch) * relAlign, slopeoffset, "Barrier")
        apoints(2) = myPoints.Add(apoints(1).Offset, apoints(1).Elevation + (Units.Feet1 + Units.Inch1), "Barrier")
        ' Points 3 and 4 each rise 0.06 while stepping 0.06 out and back, so point 4 returns to
        ' point 2's offset, forming a small notch.
        apoints(3) = myPoints.Add(apoints(2).Offset + 0.06 * -relAlign, apoints(2).Elevation + 0.06, "Barrier")
        apoints(4) = myPoints.Add(apoints(3).Offset + 0.06 * relAlign, apoints(3).Elevation + 0.06, "Barrier")
        apoints(5) = myPoints.Add(apoints(4).Offset, apoints(4).Elevation + (Units.Inch10 + Units.Inch5 + Units.Inch4), "Barrier")
        apoints(6) = myPoints.Add(apoints(5).Offset + (Units.Feet1 + Units.Inch5) * -relAlign, apoints(5).Elevation, "Barrier")
        apoints(7) = myPoints.Add(apoints(6).Offset, apoints(6).Elevation - (Units.Feet1 + Units.Inch7), "Barrier")
        apoints(8) = myPoints.Add(apoints(7).Offset + (Units.Inch4 + Units.HalfInch) * relAlign, apoints(7).Elevation, "Barrier")
        ' Point 9 drops 1.2 below point 8 at the same offset.
        apoints(9) = myPoints.Add(apoints(8).Offset, apoints(8).Elevation - 1.2, "Barrier")

        ' Point 0 is never linked; links chain points 1 to 9, and links(8) closes the loop back to
        ' point 1.
        links(0) = myLinks.Add(apoints(1), apoints(2), Codes.Barrier.Code)
        links(1) = myLinks.Add(apoints(2), apoints(3), Codes.Barrier.Code)
        links(2) = myLinks.Add(apoints(3), apoints(4), Codes.Barrier.Code)
        links(3) = myLinks.Add(apoints(4), apoints(5), Codes.Barrier.Code)
        links(4) = myLinks.Add(apoints(5), apoints(6), Codes.Barrier.Code)
        links(5) = myLinks.Add(apoints(6), apoints(7), Codes.Barrier.Code)
        links(6) = myLinks.Add(apoints(7), apoints(8), Codes.Barrier.Code)
        links(7) = myLinks.Add(apoints(8), apoints(9), Codes.Barrier.Code)
        links(8) = myLinks.Add(apoints(9), apoints(1), Codes.Barrier.Code)

        ' FormatCodes receives the comma-joined string and its separator; its result is the code
        ' set attached to the one shape.
        myShapes.Add(links, FDOTSAUtilities.FormatCodes(myShapeCode, ","))


    End Sub

#End Region


End Class
