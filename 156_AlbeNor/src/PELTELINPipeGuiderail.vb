' Builds a guiderail post cross-section for a Civil 3D corridor subassembly: a rectangle of points
' and links closed into a shape, plus a small square handrail for the HR guiderail types. Six
' input parameters are registered with defaults in GetInputParametersImplement. They are read back
' through properties that fall back to the same defaults when a name is missing. Both parameter
' collections and all drawn geometry go through MyCorridorState, which caches the active
' document's CorridorState on first use. DrawImplement hands off to DrawGuardrail, and Side 1
' mirrors every horizontal offset by negating a multiplier.
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo
Imports ElsaNo.CodesSpecific

''' <summary>
''' Overrides the SATemplate hooks for registering parameters and drawing.
''' </summary>
Public Class PELTELINPipeGuiderail
    Inherits SATemplate

    ''' <summary>
    ''' These defaults serve twice: GetInputParametersImplement registers them, and the property
    ''' getters return them when a parameter is absent.
    ''' </summary>
    Private Const SideDefault As Long = 0
    Private Const FaceDefault As Long = 0
    Private Const GuiderailTypeDefault As Long = 0
    ''' <summary>
    ''' Distance from the origin to the centre of the post. The post is 1/6 wide and centred on this
    ''' offset.
    ''' </summary>
    Private Const HorizontalOffsetDefault As Double = 0.38
    ''' <summary>
    ''' Elevation of the handrail square's top edge. It is passed as an absolute elevation, not
    ''' added to another point's elevation.
    ''' </summary>
    Private Const HandrailHeightDefault As Double = 2.83
    ''' <summary>
    ''' Height of the post rectangle above the origin's elevation.
    ''' </summary>
    Private Const TopRailHeightDefault As Double = 3.5

    ''' <summary>
    ''' Picks where the handrail square sits. Inside places it beyond points(4), toward the origin;
    ''' Outside places it beyond points(3), away from it.
    ''' </summary>
    Private Enum EnumFace
        Outside = 0
        Inside = 1
    End Enum

    ''' <summary>
    ''' The HR types add a handrail square and omit the base feature-line point points(5). The Long
    ''' properties are compared directly against these values.
    ''' </summary>
    Private Enum EnumGuiderailType
        GR_Alum = 0
        GR_AlumHR = 1
        GR_Steel = 2
        GR_SteelHR = 3
    End Enum

    ''' <summary>
    ''' Each parameter property follows this pattern. The getter falls back to the default when
    ''' looking up the name throws. The setter adds the entry when updating an existing one throws.
    ''' Either way, the backing field keeps the last value.
    ''' </summary>
    Public Property Side As Long
        Get
            Try
                _side = ParamsLong.Value("Side")
            Catch ex As Exception
                _side = SideDefault
            End Try
            Return _side
        End Get
        Set(Value As Long)
            Try
                ParamsLong("Side").Value = Value
            Catch
                ParamsLong.Add("Side", Value)
            End Try
            _side = Value
        End Set
    End Property

    Public Property Face As Long
        Get
            Try
                _face = ParamsLong.Value("Face")
            Catch ex As Exception
                _face = FaceDefault
            End Try
            Return _face
        End Get
        Set(Value As Long)
            Try
                ParamsLong("Face").Value = Value
            Catch
                ParamsLong.Add("Face", Value)
            End Try
            _face = Value
        End Set
    End Property

    Public Property GuiderailType As Long
        Get
            Try
                _guiderailType = ParamsLong.Value("GuiderailType")
            Catch ex As Exception
                _guiderailType = GuiderailTypeDefault
            End Try
            Return _guiderailType
        End Get
        Set(Value As Long)
            Try
                ParamsLong("GuiderailType").Value = Value
            Catch
                ParamsLong.Add("GuiderailType", Value)
            End Try
            _guiderailType = Value
        End Set
    End Property

    Public Property HorizontalOffset As Double
        Get
            Try
                _horizontalOffset = ParamsDouble.Value("HorizontalOffset")
            Catch ex As Exception
                _horizontalOffset = HorizontalOffsetDefault
            End Try
            Return _horizontalOffset
        End Get
        Set(Value As Double)
            Try
                ParamsDouble("HorizontalOffset").Value = Value
            Catch
                ParamsDouble.Add("HorizontalOffset", Value)
            End Try
            _horizontalOffset = Value
        End Set
    End Property

    Public Property HandrailHeight As Double
        Get
            Try
                _handrailHeight = ParamsDouble.Value("HandrailHeight")
            Catch ex As Exception
                _handrailHeight = HandrailHeightDefault
            End Try
            Return _handrailHeight
        End Get
        Set(Value As Double)
            Try
                ParamsDouble("HandrailHeight").Value = Value
            Catch
                ParamsDouble.Add("HandrailHeight", Value)
            End Try
            _handrailHeight = Value
        End Set
    End Property

    Public Property TopRailHeight As Double
        Get
            Try
                _topRailHeight = ParamsDouble.Value("TopRailHeight")
            Catch ex As Exception
                _topRailHeight = TopRailHeightDefault
            End Try
            Return _topRailHeight
        End Get
        Set(Value As Double)
            Try
                ParamsDouble("TopRailHeight").Value = Value
            Catch
                ParamsDouble.Add("TopRailHeight", Value)
            End Try
            _topRailHeight = Value
        End Set
    End Property

    Public ReadOnly Property MyCorridorState As CorridorState
        Get
            ' The first access caches the state, and later reads reuse it without querying the
            ' active document again.
            If _corridorState Is Nothing Then
                _corridorState = CivilApplication.ActiveDocument.CorridorState
            End If
            Return _corridorState
        End Get
    End Property

    Public Overloads Property ParamsLong As ParamLongCollection
        Get
            ' Every read re-fetches the collection from MyCorridorState, so the getter does not
            ' return a value the setter stored earlier.
            _paramsLong = MyCorridorState.ParamsLong
            Return _paramsLong
        End Get
        Set(value As ParamLongCollection)
            _paramsLong = value
        End Set
    End Property

    Public Overloads Property ParamsDouble As ParamDoubleCollection
        Get
            ' Same re-fetch behaviour as ParamsLong.
            _paramsDouble = MyCorridorState.ParamsDouble
            Return _paramsDouble
        End Get
        Set(value As ParamDoubleCollection)
            _paramsDouble = value
        End Set
    End Property

    ''' <summary>
    ''' These backing fields only hold the most recent value read or written by each property.
    ''' </summary>
    Private _side As Long
    Private _face As Long
    Private _guiderailType As Long
    Private _horizontalOffset As Double
    Private _handrailHeight As Double
    Private _topRailHeight As Double

    Private _corridorState As CorridorState
    Private _paramsLong As ParamLongCollection
    Private _paramsDouble As ParamDoubleCollection

    ''' <summary>
    ''' Registers all six parameters with their defaults by calling Add directly, without the
    ''' try/update path the setters use.
    ''' </summary>
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)
        ParamsLong = corridorState.ParamsLong
        ParamsDouble = corridorState.ParamsDouble

        ParamsLong.Add("Side", SideDefault)
        ParamsLong.Add("Face", FaceDefault)
        ParamsLong.Add("GuiderailType", GuiderailTypeDefault)

        ParamsDouble.Add("HorizontalOffset", HorizontalOffsetDefault)
        ParamsDouble.Add("HandrailHeight", HandrailHeightDefault)
        ParamsDouble.Add("TopRailHeight", TopRailHeightDefault)

    End Sub

    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)
        DrawGuardrail(corridorState)

    End Sub
    ''' <summary>
    ''' Adds the post points first, then the four post links and their shape, and then, for HR types
    ''' only, the handrail square's points, links and shape. All of it goes into MyCorridorState's
    ''' collections.
    ''' </summary>
    Public Sub DrawGuardrail(corridorState As CorridorState)

        Dim myMultiplier As Double = 1
        ' Index 0 is the origin, 1 to 4 are the post corners, and 5 is the base feature-line
        ' point.
        Dim points(5) As Point
        ' The four corners of the handrail square, listed in drawing order.
        Dim points2(3) As Point
        ' Width of the post rectangle.
        Dim slope As Double = 1 / 6
        Dim GuiderailLinks As New List(Of Link)
        Dim HandrailLinks As New List(Of Link)

        Dim myGuiderailPoints As PointCollection = MyCorridorState.Points
        Dim myGuiderailLinks As LinkCollection = MyCorridorState.Links
        Dim shapes As ShapeCollection = MyCorridorState.Shapes

        ' Side 1 negates every horizontal step, producing a mirror image about the origin.
        If Side = 1 Then
            myMultiplier = -1.0
        End If

        points(0) = myGuiderailPoints.Add(0, 0, Codes.Rail.Code())
        ' The post starts half a width before HorizontalOffset. For example, with the defaults and
        ' Side 0, 0.38 - 1/12 gives about 0.2967.
        points(1) = myGuiderailPoints.Add((points(0).Offset + (HorizontalOffset - (slope / 2))) * myMultiplier, points(0).Elevation, Codes.Rail.Code())
        ' Moves one post width outward from points(1), giving about 0.4633 with the defaults.
        points(2) = myGuiderailPoints.Add(points(1).Offset + (slope * myMultiplier), points(1).Elevation, Codes.Rail.Code())
        ' The outer top corner, at TopRailHeight (3.5 by default) above the base.
        points(3) = myGuiderailPoints.Add(points(2).Offset, points(2).Elevation + TopRailHeight, Codes.Rail.Code())
        ' The inner top corner, directly above points(1).
        points(4) = myGuiderailPoints.Add(points(3).Offset - (slope * myMultiplier), points(3).Elevation, Codes.Rail.Code())
        ' Only non-HR types get a base point at exactly HorizontalOffset carrying both the rail
        ' code and the feature-line code.
        If GuiderailType <> EnumGuiderailType.GR_AlumHR And GuiderailType <> EnumGuiderailType.GR_SteelHR Then
            points(5) = myGuiderailPoints.Add((points(0).Offset + (HorizontalOffset)) * myMultiplier, points(0).Elevation, FDOTSAUtilities.FormatCodes(Codes.Rail.Code() & "," & Codes.PipeRail_FeatureLine.Code(), ","))
        End If

        ' Links 1-2-3-4-1 close the rectangle, and that closed loop is what the shape needs.
        GuiderailLinks.Add(myGuiderailLinks.Add(points(1), points(2), Codes.Rail.Code()))
        GuiderailLinks.Add(myGuiderailLinks.Add(points(2), points(3), Codes.Rail.Code()))
        GuiderailLinks.Add(myGuiderailLinks.Add(points(3), points(4), Codes.Rail.Code()))
        GuiderailLinks.Add(myGuiderailLinks.Add(points(4), points(1), Codes.Rail.Code()))
        shapes.Add(GuiderailLinks.ToArray, Codes.Rail.Code())

        ' The handrail square is 0.125 on a side and sits a 0.125 gap away from a post face, with
        ' its top at HandrailHeight.
        If GuiderailType = EnumGuiderailType.GR_AlumHR Or GuiderailType = EnumGuiderailType.GR_SteelHR Then
            If Side = 0 And Face = EnumFace.Inside Then
                ' Example with Side 0 and defaults: points(4) at about 0.2967 gives corners at
                ' about 0.1717 and 0.0467, at elevations 2.83 and 2.705.
                points2(0) = myGuiderailPoints.Add(points(4).Offset - (0.125 * myMultiplier), HandrailHeight, Codes.Rail.Code())
                ' The far top corner carries the feature-line code.
                points2(1) = myGuiderailPoints.Add(points2(0).Offset - (0.125 * myMultiplier), points2(0).Elevation, FDOTSAUtilities.FormatCodes(Codes.Rail.Code() & "," & Codes.PipeRail_FeatureLine.Code(), ","))
                points2(2) = myGuiderailPoints.Add(points2(1).Offset, points2(1).Elevation - 0.125, Codes.Rail.Code())
                points2(3) = myGuiderailPoints.Add(points2(2).Offset + (0.125 * myMultiplier), points2(2).Elevation, Codes.Rail.Code())
            ElseIf Side = 0 And Face = EnumFace.Outside Then
                ' Example with Side 0 and defaults: points(3) at about 0.4633 gives corners at
                ' about 0.5883 and 0.7133.
                points2(0) = myGuiderailPoints.Add(points(3).Offset + (0.125 * myMultiplier), HandrailHeight, Codes.Rail.Code())
                points2(1) = myGuiderailPoints.Add(points2(0).Offset + (0.125 * myMultiplier), points2(0).Elevation, FDOTSAUtilities.FormatCodes(Codes.Rail.Code() & "," & Codes.PipeRail_FeatureLine.Code(), ","))
                points2(2) = myGuiderailPoints.Add(points2(1).Offset, points2(1).Elevation - 0.125, Codes.Rail.Code())
                points2(3) = myGuiderailPoints.Add(points2(2).Offset - (0.125 * myMultiplier), points2(2).Elevation, Codes.Rail.Code())
            ElseIf Side = 1 And Face = EnumFace.Inside Then
                points2(0) = myGuiderailPoints.Add(points(4).Offset - (0.125 * myMultiplier), HandrailHeight, Codes.Rail.Code())
                points2(1) = myGuiderailPoints.Add(points2(0).Offset - (0.125 * myMultiplier), points2(0).Elevation, FDOTSAUtilities.FormatCodes(Codes.Rail.Code() & "," & Codes.PipeRail_FeatureLine.Code(), ","))
                points2(2) = myGuiderailPoints.Add(points2(1).Offset, points2(1).Elevation - 0.125, Codes.Rail.Code())
                points2(3) = myGuiderailPoints.Add(points2(2).Offset + (0.125 * myMultiplier), points2(2).Elevation, Codes.Rail.Code())
            ElseIf Side = 1 And Face = EnumFace.Outside Then
                points2(0) = myGuiderailPoints.Add(points(3).Offset + (0.125 * myMultiplier), HandrailHeight, Codes.Rail.Code())
                points2(1) = myGuiderailPoints.Add(points2(0).Offset + (0.125 * myMultiplier), points2(0).Elevation, FDOTSAUtilities.FormatCodes(Codes.Rail.Code() & "," & Codes.PipeRail_FeatureLine.Code(), ","))
                points2(2) = myGuiderailPoints.Add(points2(1).Offset, points2(1).Elevation - 0.125, Codes.Rail.Code())
                points2(3) = myGuiderailPoints.Add(points2(2).Offset - (0.125 * myMultiplier), points2(2).Elevation, Codes.Rail.Code())
            End If

            ' Closes the square in the same way as the post, as a loop of four links.
            HandrailLinks.Add(myGuiderailLinks.Add(points2(0), points2(1), Codes.Rail.Code()))
            HandrailLinks.Add(myGuiderailLinks.Add(points2(1), points2(2), Codes.Rail.Code()))
            HandrailLinks.Add(myGuiderailLinks.Add(points2(2), points2(3), Codes.Rail.Code()))
            HandrailLinks.Add(myGuiderailLinks.Add(points2(3), points2(0), Codes.Rail.Code()))
            ' The handrail gets its own shape, separate from the post's.
            shapes.Add(HandrailLinks.ToArray, Codes.Rail.Code())

        End If

    End Sub
End Class
