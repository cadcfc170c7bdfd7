' Builds a roadside guardrail cross-section for a Civil 3D corridor subassembly: a post, an offset
' block against it, and a corrugated beam on the block. The guardrail's inputs (side, face, beam
' type, post type, height and post depth) live in the corridor state's named long and double
' parameter collections, and properties read them back with fallbacks to the constants.
' DrawImplement hands off to DrawGuardrail, which calls CreatePost, CreateOffsetBlock and
' CreateBeam in that order, because the block is placed from the post's points and the beam from
' the block's points. Side picks the mirror sign used for every horizontal step, and Face combined
' with Side decides which side of the post the block and beam go on.
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.Runtime
Imports System.Collections.Generic
Imports ElsaNo


''' <summary>
''' Each parameter property reads the corridor state again on every get, so its private field only
''' holds the last value read or written.
''' </summary>
Public Class AlbeNor
    Inherits SATemplate

#Region "Parameters"

    ''' <summary>
    ''' These defaults are used when the parameters are first registered and again whenever a
    ''' property read throws.
    ''' </summary>
    Private Const SideDefault As Long = 0
    Private Const FaceDefault As Long = 0
    ''' <summary>
    ''' 2.0833 is 25/12, matching the 25" in the Height comment; lengths in this class are inches
    ''' divided by 12.
    ''' </summary>
    Private Const HeightDefault As Double = 2.0833
    ''' <summary>
    ''' 3.8333 is 46/12, in the same inches-over-twelve form.
    ''' </summary>
    Private Const DepthDefault As Double = 3.8333
    Private Const BeamTypeDefault As Long = 0
    Private Const PostTypeDefault As Long = 0

    ' Class Enums
    Private Enum EnumFace As Integer
        Outside = 0
        Inside = 1
    End Enum

    ''' <summary>
    ''' CreatePost compares PostType against these values to choose the post width.
    ''' </summary>
    Private Enum EnumPostType As Integer
        Timber = 0
        SteelW6x85 = 1
        SteelW6x9 = 2
        SteelC6 = 3
    End Enum

    Private _side As Long
    ' Property Side
    '
    ' Gets and sets the guardrail side.
    ' Default value = left side.
    ' 0 = Left,
    ' 1 = Right 

    Public Property Side() As Long
        Get
            ' Any exception from the lookup, such as a missing "Side" entry, yields SideDefault
            ' (0, left) rather than propagating.
            Try
                _side = ParamsLong.Value("Side")
            Catch ex As Exception
                _side = SideDefault
            End Try
            Return _side
        End Get
        Set(ByVal value As Long)
            ' Updates the existing entry and falls back to adding a new one if the update throws,
            ' so the setter works whether or not the parameter was registered.
            Try
                ParamsLong.Item("Side").Value = value
            Catch ex As Exception
                ParamsLong.Add("Side", value)
            End Try
            _side = value
        End Set
    End Property

    Private _face As Long
    ' Property Face
    '
    ' Gets and sets the guardrail face.
    ' Default value = Outside face
    ' 0 = Outside face,
    ' 1 = Inside face

    Public Property Face() As Long
        Get
            Try
                _face = ParamsLong.Value("Face")
            Catch ex As Exception
                _face = FaceDefault
            End Try
            Return _face
        End Get
        Set(ByVal value As Long)
            Try
                ParamsLong.Item("Face").Value = value
            Catch ex As Exception
                ParamsLong.Add("Face", value)
            End Try
            _face = value
        End Set
    End Property

    Private _beamType As Long
    ' Property BeamType
    '
    ' Gets and sets the beam type.
    ' Default value = No differential
    ' 0 = No differential,
    ' 1 = With differential

    Public Property BeamType() As Long
        Get
            Try
                _beamType = ParamsLong.Value("BeamType")
            Catch ex As Exception
                ' Falls back to a literal 0, the same value as BeamTypeDefault.
                _beamType = 0L
            End Try
            Return _beamType
        End Get
        Set(ByVal value As Long)
            Try
                ParamsLong.Item("BeamType").Value = value
            Catch ex As Exception
                ParamsLong.Add("BeamType", value)
            End Try
            _beamType = value
        End Set
    End Property

    Private _height As Double
    ' Property Height
    '
    'Gets and sets height of beam.
    'default value is 25"

    Public Property Height() As Double
        Get
            Try
                ' Stored under the key "BeamHeight", not "Height"; CreatePost uses it as the
                ' post's height above its base point, and the offset block's top sits at that
                ' elevation.
                _height = ParamsDouble.Value("BeamHeight")
            Catch ex As Exception
                _height = HeightDefault
            End Try
            Return _height
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("BeamHeight").Value = value
            Catch ex As Exception
                ParamsDouble.Add("BeamHeight", value)
            End Try
            _height = value
        End Set
    End Property

    Private _depth As Double
    ' Property Depth
    '
    ' Gets and sets depth of post.

    Public Property Depth() As Double
        Get
            Try
                ' Stored under "PostDepth"; CreatePost extends the post this far below its base
                ' point.
                _depth = ParamsDouble.Value("PostDepth")
            Catch ex As Exception
                _depth = DepthDefault
            End Try
            Return _depth
        End Get
        Set(ByVal value As Double)
            Try
                ParamsDouble.Item("PostDepth").Value = value
            Catch ex As Exception
                ParamsDouble.Add("PostDepth", value)
            End Try
            _depth = value
        End Set
    End Property

    Private _postType As Long
    ' Property PostType
    '
    ' Gets and sets the post type.
    ' Default value = Timber
    ' 0 = Timber,
    ' 1 = Steel, W6x85
    ' 2 = Steel, W6x9
    ' 3 = Steel, C6
    '
    Public Property PostType() As Long
        Get
            Try
                _postType = ParamsLong.Value("PostType")
            Catch ex As Exception
                ' Falls back to 0 (Timber); a stored value outside 0 to 3 matches no branch in
                ' CreatePost and gives a zero-width post.
                _postType = 0L
            End Try
            Return _postType
        End Get
        Set(ByVal value As Long)
            Try
                ParamsLong.Item("PostType").Value = value
            Catch ex As Exception
                ParamsLong.Add("PostType", value)
            End Try
            _postType = value
        End Set
    End Property

    'corridor state
    Private _corridorState As CorridorState

    ''' <summary>
    ''' Fetched from the active document on first use and reused afterwards; the parameter
    ''' collections and DrawGuardrail's point, link and shape collections all come through here, not
    ''' from the corridorState argument of the overrides.
    ''' </summary>
    Public ReadOnly Property MyCorridorState() As CorridorState
        Get
            If _corridorState Is Nothing = True Then
                _corridorState = CivilApplication.ActiveDocument.CorridorState
            End If
            Return _corridorState
        End Get

    End Property


    Private _paramsLong As ParamLongCollection
    Public Property ParamsLong() As ParamLongCollection
        Get
            ' The getter always replaces the field with the collection from MyCorridorState, so a
            ' value assigned through the setter is not what later reads return.
            _paramsLong = MyCorridorState.ParamsLong
            Return _paramsLong
        End Get
        Set(ByVal value As ParamLongCollection)
            _paramsLong = value
        End Set
    End Property

    Private _paramsDouble As ParamDoubleCollection
    Public Property ParamsDouble() As ParamDoubleCollection
        Get
            _paramsDouble = MyCorridorState.ParamsDouble
            Return _paramsDouble
        End Get
        Set(ByVal value As ParamDoubleCollection)
            _paramsDouble = value
        End Set
    End Property

    Private _paramsString As ParamStringCollection
    Public Property ParamsString() As ParamStringCollection
        Get
            _paramsString = MyCorridorState.ParamsString
            Return _paramsString
        End Get
        Set(ByVal value As ParamStringCollection)
            _paramsString = value
        End Set
    End Property

#End Region



    Public Sub New()
    End Sub

    ' This method is invoked each time a new subassembly with this name is created. It defines
    ' the parameters that must be specified by users when they add this subassembly to a
    ' corridor.
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As CorridorState)

        ' These assignments go through the setters; the Add calls below go through the getters and
        ' so reach MyCorridorState's collections.
        ParamsLong = corridorState.ParamsLong
        ParamsDouble = corridorState.ParamsDouble

        ' Registers all six inputs with their defaults so they appear as parameters when the
        ' subassembly is created.
        ParamsLong.Add("Side", SideDefault)
        ParamsLong.Add("Face", FaceDefault)
        ParamsLong.Add("BeamType", BeamTypeDefault)
        ParamsLong.Add("PostType", PostTypeDefault)
        ParamsDouble.Add("BeamHeight", HeightDefault)
        ParamsDouble.Add("PostDepth", DepthDefault)

    End Sub

    ''' <summary>
    ''' Drawing is delegated entirely to DrawGuardrail, which reads its inputs from the parameter
    ''' properties.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As CorridorState)

        DrawGuardrail(corridorState)

    End Sub

    Public Sub DrawGuardrail(ByVal corridorState As CorridorState)

        Dim postPoints(5) As Point

        Dim BlockPoints(3) As Point

        Dim BeamPoints(5) As Point

        'Link collections to store created geometry
        Dim postLinks As New List(Of Link)
        Dim blockLinks As New List(Of Link)
        Dim beamLinks As New List(Of Link)


        'Corridor collections to add points, links, shapes to
        Dim corridorPoints As PointCollection = MyCorridorState.Points
        Dim corridorLinks As LinkCollection = MyCorridorState.Links
        Dim corridorShapes As ShapeCollection = MyCorridorState.Shapes

        'flip variable to use in representing L/R
        Dim flip As Double = 1
        ' flip multiplies every sideways step: Side 1 mirrors the section to negative offsets, and
        ' any other value keeps positive offsets.
        If (Me.Side = 1) Then
            flip = -1
        End If

        ' The order matters: CreateOffsetBlock reads postPoints and CreateBeam reads BlockPoints,
        ' and CreateBeam may replace BeamPoints with a longer array because that parameter is
        ' ByRef.
        CreatePost(postPoints, corridorPoints, postLinks, corridorLinks, flip)
        CreateOffsetBlock(BlockPoints, corridorPoints, postPoints, blockLinks, corridorLinks, flip)
        CreateBeam(BeamPoints, corridorPoints, BlockPoints, beamLinks, corridorLinks, flip)
        ' *** Draw Shape
        corridorShapes.Add(postLinks.ToArray, CodesSpecific.Codes.Guardrail.Code)
        ' Only the closed post and block outlines become shapes; the beam's links form an open
        ' chain with no closing link, so they stay as links only.
        corridorShapes.Add(blockLinks.ToArray, CodesSpecific.Codes.Guardrail.Code)

    End Sub

    Public Sub CreatePost(ByRef postPoints() As Point, ByRef corridorPoints As PointCollection, ByRef postLinks As List(Of Link), ByRef corridorLinks As LinkCollection, ByVal flip As Double)

        ' Post width in inches over 12; for example Timber gives 8/12 = 0.6667.
        Dim taper As Double = 0
        If PostType = EnumPostType.Timber Then
            taper = 8.0 / 12.0
        ElseIf PostType = EnumPostType.SteelW6x85 Then
            taper = 8.5 / 12.0
        ElseIf PostType = EnumPostType.SteelW6x9 Then
            taper = 9.0 / 12.0
        ElseIf PostType = EnumPostType.SteelC6 Then
            taper = 6.0 / 12.0
        End If

        'add point feature for post
        postPoints(0) = corridorPoints.Add(0, 0, CodesSpecific.Codes.Guardrail.Code)

        'add offset and elevation for the remaining points
        postPoints(1) = corridorPoints.Add(postPoints(0).Offset, postPoints(0).Elevation + Me.Height, CodesSpecific.Codes.Guardrail.Code)
        ' The post is traced as a rectangle: up Height, across taper*flip, and back down to
        ' elevation 0. With the defaults, Timber and Side 0, points 0 to 3 are (0, 0), (0,
        ' 2.0833), (0.6667, 2.0833) and (0.6667, 0).
        postPoints(2) = corridorPoints.Add(postPoints(1).Offset + (taper * flip), postPoints(1).Elevation, CodesSpecific.Codes.Guardrail.Code)
        postPoints(3) = corridorPoints.Add(postPoints(2).Offset, postPoints(2).Elevation - Me.Height, CodesSpecific.Codes.Guardrail.Code)
        ' Points 4 and 5 extend the rectangle Depth below the base, e.g. (0.6667, -3.8333) and (0,
        ' -3.8333) with the defaults.
        postPoints(4) = corridorPoints.Add(postPoints(3).Offset, postPoints(3).Elevation - Me.Depth, CodesSpecific.Codes.Guardrail.Code)
        postPoints(5) = corridorPoints.Add(postPoints(4).Offset - (taper * flip), postPoints(4).Elevation, CodesSpecific.Codes.Guardrail.Code)

        ''add links between the points
        postLinks.Add(corridorLinks.Add(postPoints(0), postPoints(1), CodesSpecific.Codes.Guardrail.Code))
        postLinks.Add(corridorLinks.Add(postPoints(1), postPoints(2), CodesSpecific.Codes.Guardrail.Code))
        postLinks.Add(corridorLinks.Add(postPoints(2), postPoints(3), CodesSpecific.Codes.Guardrail.Code))
        postLinks.Add(corridorLinks.Add(postPoints(3), postPoints(4), CodesSpecific.Codes.Guardrail.Code))
        postLinks.Add(corridorLinks.Add(postPoints(4), postPoints(5), CodesSpecific.Codes.Guardrail.Code))
        ' The closing link from point 5 back to point 0 makes the outline closed, as the shape
        ' added in DrawGuardrail requires.
        postLinks.Add(corridorLinks.Add(postPoints(5), postPoints(0), CodesSpecific.Codes.Guardrail.Code))

    End Sub

    Public Sub CreateOffsetBlock(ByRef blockPoints() As Point, ByRef corridorPoints As PointCollection, ByVal postPoints() As Point, ByRef blockLinks As List(Of Link), ByRef corridorLinks As LinkCollection, ByVal flip As Double)

        ' Block height is 14/12 for BeamType 0 and 22/12 for BeamType 1; any other value leaves it
        ' 0.
        Dim TaperedOffsetBlock As Double = 0
        If Me.BeamType = 0 Then
            TaperedOffsetBlock = 14.0 / 12.0
        ElseIf Me.BeamType = 1 Then
            TaperedOffsetBlock = 22.0 / 12.0
        End If

        ' Face 1 starts the block at post point 1 and steps by -flip, putting it on the post's
        ' base-point side; Face 0 starts at post point 2 and steps by +flip, beyond the far edge.
        ' Side or Face values other than 0 and 1 match no branch and leave blockPoints unset.
        If (Me.Side = 0 And Me.Face = 1) Then
            blockPoints(0) = corridorPoints.Add(postPoints(1).Offset, postPoints(1).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(1) = corridorPoints.Add(blockPoints(0).Offset - (4.0 / 6.0 * flip), blockPoints(0).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(2) = corridorPoints.Add(blockPoints(1).Offset, blockPoints(1).Elevation - TaperedOffsetBlock, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(3) = corridorPoints.Add(blockPoints(2).Offset + (4.0 / 6.0 * flip), blockPoints(2).Elevation, CodesSpecific.Codes.Guardrail.Code)
        ElseIf (Me.Side = 0 And Me.Face = 0) Then

            ' Example with Side 0, Face 0, Timber and BeamType 0: post point 2 is (0.6667,
            ' 2.0833), so the block corners are (0.6667, 2.0833), (1.3333, 2.0833), (1.3333,
            ' 0.9167) and (0.6667, 0.9167). The block width is 4/6, which equals 8/12.
            blockPoints(0) = corridorPoints.Add(postPoints(2).Offset, postPoints(2).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(1) = corridorPoints.Add(blockPoints(0).Offset + (4.0 / 6.0 * flip), blockPoints(0).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(2) = corridorPoints.Add(blockPoints(1).Offset, blockPoints(1).Elevation - TaperedOffsetBlock, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(3) = corridorPoints.Add(blockPoints(2).Offset - (4.0 / 6.0 * flip), blockPoints(2).Elevation, CodesSpecific.Codes.Guardrail.Code)

        ElseIf (Me.Side = 1 And Me.Face = 0) Then
            ' This body is identical to the Side 0, Face 0 branch; flip = -1 alone mirrors the
            ' block to negative offsets beyond the post.
            blockPoints(0) = corridorPoints.Add(postPoints(2).Offset, postPoints(2).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(1) = corridorPoints.Add(blockPoints(0).Offset + (4.0 / 6.0 * flip), blockPoints(0).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(2) = corridorPoints.Add(blockPoints(1).Offset, blockPoints(1).Elevation - TaperedOffsetBlock, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(3) = corridorPoints.Add(blockPoints(2).Offset - (4.0 / 6.0 * flip), blockPoints(2).Elevation, CodesSpecific.Codes.Guardrail.Code)
        ElseIf (Me.Side = 1 And Me.Face = 1) Then
            ' With flip = -1 the step -(4/6 * flip) is positive, so the Side 1 inside block sits
            ' at positive offsets from point 1, mirroring the Side 0 inside case.
            blockPoints(0) = corridorPoints.Add(postPoints(1).Offset, postPoints(1).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(1) = corridorPoints.Add(blockPoints(0).Offset - (4.0 / 6.0 * flip), blockPoints(0).Elevation, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(2) = corridorPoints.Add(blockPoints(1).Offset, blockPoints(1).Elevation - TaperedOffsetBlock, CodesSpecific.Codes.Guardrail.Code)
            blockPoints(3) = corridorPoints.Add(blockPoints(2).Offset + (4.0 / 6.0 * flip), blockPoints(2).Elevation, CodesSpecific.Codes.Guardrail.Code)
        End If

        ''add links between the points
        blockLinks.Add(corridorLinks.Add(blockPoints(0), blockPoints(1), CodesSpecific.Codes.Guardrail.Code))
        ' Point 0 and point 3 lie on the post face, and point 1 and point 2 form the block's outer
        ' edge, which CreateBeam uses as its starting offset.
        blockLinks.Add(corridorLinks.Add(blockPoints(1), blockPoints(2), CodesSpecific.Codes.Guardrail.Code))
        blockLinks.Add(corridorLinks.Add(blockPoints(2), blockPoints(3), CodesSpecific.Codes.Guardrail.Code))
        blockLinks.Add(corridorLinks.Add(blockPoints(3), blockPoints(0), CodesSpecific.Codes.Guardrail.Code))

    End Sub

    Public Sub CreateBeam(ByRef beamPoints() As Point, ByRef corridorPoints As PointCollection, ByVal blockPoints() As Point, ByRef beamLinks As List(Of Link), ByRef corridorLinks As LinkCollection, ByVal flip As Double)

        ' faceFlip equals the sign of the block's step away from the post in CreateOffsetBlock
        ' (for example -1 for Side 0, Face 1), so the beam's outward points stick out away from
        ' the block whichever way the section is mirrored.
        Dim faceFlip As Double = 1.0

        If (Me.Side = 0 And Me.Face = 1) Or (Me.Side = 1 And Me.Face = 0) Then
            faceFlip = -1.0
        End If

        If (Me.BeamType = 0) Then

            ' The beam starts at the block's outer top corner offset and 12.25/24 above the
            ' block's mid-height. With the defaults the block runs from 2.0833 down to 0.9167, its
            ' middle is 1.5, and point 0 lands at 2.0104.
            beamPoints(0) = corridorPoints.Add(blockPoints(1).Offset, blockPoints(1).Elevation - (((blockPoints(1).Elevation - blockPoints(2).Elevation) / 2.0) - 12.25 / 24.0), CodesSpecific.Codes.Guardrail.Code)
            ' Point 1 carries both the Guardrail code and the GuardRail_FeatureLine code, joined
            ' with a comma and passed through FDOTSAUtilities.FormatCodes.
            beamPoints(1) = corridorPoints.Add(beamPoints(0).Offset + (3.25 / 12.0 * faceFlip), beamPoints(0).Elevation - 4.625 / 24.0, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Guardrail.Code & "," & CodesSpecific.Codes.GuardRail_FeatureLine.Code, ","))
            beamPoints(2) = corridorPoints.Add(beamPoints(1).Offset - (3.25 / 12.0 * faceFlip), beamPoints(1).Elevation - 3.25 / 12.0, CodesSpecific.Codes.Guardrail.Code)
            ' This short 1.5/16 drop separates the two 3.25/12 outward bulges of the two-bulge
            ' profile.
            beamPoints(3) = corridorPoints.Add(beamPoints(2).Offset, beamPoints(2).Elevation - 1.5 / 16.0, CodesSpecific.Codes.Guardrail.Code)
            beamPoints(4) = corridorPoints.Add(beamPoints(3).Offset + (3.25 / 12.0 * faceFlip), beamPoints(3).Elevation - 3.25 / 12.0, CodesSpecific.Codes.Guardrail.Code)
            ' The drops sum to 2*4.625/24 + 2*3.25/12 + 1.5/16 = 12.25/12, so point 5 ends
            ' 12.25/24 below the block's mid-height and the profile is centred on the block.
            beamPoints(5) = corridorPoints.Add(beamPoints(4).Offset - (3.25 / 12.0 * faceFlip), beamPoints(4).Elevation - 4.625 / 24.0, CodesSpecific.Codes.Guardrail.Code)

            ''add links between the points
            beamLinks.Add(corridorLinks.Add(beamPoints(0), beamPoints(1), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(1), beamPoints(2), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(2), beamPoints(3), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(3), beamPoints(4), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(4), beamPoints(5), CodesSpecific.Codes.Guardrail.Code))

        Else

            ' The three-bulge profile needs nine points, so the six-element array is grown by
            ' three; because the parameter is ByRef, the caller's array is replaced too.
            Array.Resize(beamPoints, beamPoints.Length + 3)

            ' With BeamType 1 the block is 22/12 tall, so its middle with the default height is
            ' 1.1667 and 20.25/24 above it again gives 2.0104, the same start elevation as the
            ' two-bulge beam.
            beamPoints(0) = corridorPoints.Add(blockPoints(1).Offset, blockPoints(1).Elevation - (((blockPoints(1).Elevation - blockPoints(2).Elevation) / 2.0) - 20.25 / 24.0), CodesSpecific.Codes.Guardrail.Code)
            beamPoints(1) = corridorPoints.Add(beamPoints(0).Offset + (3.25 / 12.0 * faceFlip), beamPoints(0).Elevation - 4.75 / 24.0, FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Guardrail.Code & "," & CodesSpecific.Codes.GuardRail_FeatureLine.Code, ","))
            beamPoints(2) = corridorPoints.Add(beamPoints(1).Offset - (3.25 / 12.0 * faceFlip), beamPoints(1).Elevation - 3.25 / 12.0, CodesSpecific.Codes.Guardrail.Code)
            beamPoints(3) = corridorPoints.Add(beamPoints(2).Offset, beamPoints(2).Elevation - 1.5 / 16.0, CodesSpecific.Codes.Guardrail.Code)

            beamPoints(4) = corridorPoints.Add(beamPoints(3).Offset + (3.25 / 12.0 * faceFlip), beamPoints(3).Elevation - 3.25 / 12.0, CodesSpecific.Codes.Guardrail.Code)
            ' The middle step here drops 3.25/12 instead of returning level with a 1.5/16 gap,
            ' linking the second and third bulges of the profile.
            beamPoints(5) = corridorPoints.Add(beamPoints(4).Offset - (3.25 / 12.0 * faceFlip), beamPoints(4).Elevation - 3.25 / 12.0, CodesSpecific.Codes.Guardrail.Code)
            beamPoints(6) = corridorPoints.Add(beamPoints(5).Offset, beamPoints(5).Elevation - 1.5 / 16.0, CodesSpecific.Codes.Guardrail.Code)

            beamPoints(7) = corridorPoints.Add(beamPoints(6).Offset + (3.25 / 12.0 * faceFlip), beamPoints(6).Elevation - 3.25 / 12.0, CodesSpecific.Codes.Guardrail.Code)
            beamPoints(8) = corridorPoints.Add(beamPoints(7).Offset - (3.25 / 12.0 * faceFlip), beamPoints(7).Elevation - 4.75 / 24.0, CodesSpecific.Codes.Guardrail.Code)

            ' Eight links join points 0 to 8 in sequence, leaving the beam profile open.
            beamLinks.Add(corridorLinks.Add(beamPoints(0), beamPoints(1), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(1), beamPoints(2), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(2), beamPoints(3), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(3), beamPoints(4), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(4), beamPoints(5), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(5), beamPoints(6), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(6), beamPoints(7), CodesSpecific.Codes.Guardrail.Code))
            beamLinks.Add(corridorLinks.Add(beamPoints(7), beamPoints(8), CodesSpecific.Codes.Guardrail.Code))

        End If
    End Sub

End Class
