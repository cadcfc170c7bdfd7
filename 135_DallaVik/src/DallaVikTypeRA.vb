' Draws a curb cross-section, with an optional base layer under it, as a corridor subassembly
' built on SATemplate. GetInputParametersImplement registers every parameter with its default.
' GetOutputParametersImplement marks the adjacent lane slope as an output. DrawImplement reads the
' parameters back, may replace the slope with a superelevation value, and then adds points, links
' and closed shapes to the corridor state. Each parameter property reads and writes the parameter
' collections of the corridor state cached in MyCorridorState, and falls back to a constant
' default whenever the collection throws.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Runtime
Imports ElsaNo

''' <summary>
''' Geometry is built in local offset/elevation coordinates relative to the insertion origin.
''' DrawImplement is the only method that adds points, links and shapes, and the
''' CalculatePointBySlopeAndLength overloads supply its sloped positions.
''' </summary>
Public Class DallaVikTypeRA
    Inherits SATemplate

    ' Consts for default values
    Const SideDefault As Int32 = 0
    ''' <summary>
    ''' Defaults are used whenever a parameter lookup throws. SideDefault 0 gives sideSign +1, so
    ''' nothing is mirrored. InsertionPointDefault 0 puts the origin at the curb lip.
    ''' SuperElevationTypeDefault 0 skips the superelevation lookup in DrawImplement.
    ''' </summary>
    Const AdjacentLaneSlopeDefault As Double = 0.0
    Const InsertionPointDefault As Integer = 0
    ''' <summary>
    ''' These defaults are in drawing units. A BaseDepth of zero or less removes every base point
    ''' and the base shape in DrawImplement.
    ''' </summary>
    Const BaseDepthDefault As Double = 0.667
    Const BaseExtensionDefault As Double = 0.333
    Const SuperElevationTypeDefault As Integer = 0

    'Consts for CodeStrings
    Private CodePointCurbLipDefault As String = CodesSpecific.Codes.Flange.Code
    ''' <summary>
    ''' Default code strings, one per code property, come from CodesSpecific. The inside and outside
    ''' curb bottom defaults share the same BottomCurb code, so both points carry identical codes
    ''' unless one parameter is changed.
    ''' </summary>
    Private CodePointCurbFlowlineGutterDefault As String = CodesSpecific.Codes.Flowline_Gutter.Code
    Private CodePointCurbFaceDefault As String = CodesSpecific.Codes.Face_Curb.Code
    Private CodePointCurbBackDefault As String = CodesSpecific.Codes.BackCurb.Code
    Private CodePointCurbInsideBottomDefault As String = CodesSpecific.Codes.BottomCurb.Code
    Private CodePointCurbOutsideBottomDefault As String = CodesSpecific.Codes.BottomCurb.Code
    Private CodePointBaseInsideBottomDefault As String = CodesSpecific.Codes.Base_Inside.Code
    Private CodePointBaseOutsideBottomDefault As String = CodesSpecific.Codes.Base_Outside.Code

    ''' <summary>
    ''' The link code defaults pass through FDOTSAUtilities.FormatCodes before use. The two shape
    ''' code defaults go to ShapeCollection.Add unchanged.
    ''' </summary>
    Private CodeLinkCurbTopDefault As String = CodesSpecific.Codes.TopCurb.Code
    Private CodeLinkDatumDefault As String = CodesSpecific.Codes.Datum.Code
    Private CodeShapeCurbDefault As String = CodesSpecific.Codes.Curb.Code
    Private CodeShapeBaseDefault As String = CodesSpecific.Codes.Base.Code

    ' Variables for input parameters
    Private _side As Long
    ''' <summary>
    ''' These are backing fields for the input properties. Each getter overwrites its field from the
    ''' parameter collection on every read, so a field holds only the last value read or written.
    ''' </summary>
    Private _insertionPoint As Long
    Private _baseDepth As Double
    Private _baseExtension As Double
    Private _adjacentLaneSlope As Double
    Private _superElevationType As Long

    ' Private variables for data access
    Private _corridorState As Autodesk.Civil.Runtime.CorridorState
    ''' <summary>
    ''' These fields are reassigned from MyCorridorState on every getter call, so a value stored
    ''' through a setter is replaced on the next read.
    ''' </summary>
    Private _paramsLong As ParamLongCollection
    Private _paramsDouble As ParamDoubleCollection
    Private _paramsString As ParamStringCollection

    ''' <summary>
    ''' These are backing fields for the code-string properties. _codePointCurbFlange backs the
    ''' CodePointCurbLip property and is stored under the "CodePointCurbLip" key.
    ''' </summary>
    Private _codePointCurbFlange As String
    Private _codePointCurbFlowlineGutter As String
    Private _codePointCurbFace As String
    Private _codePointCurbBack As String
    Private _codePointCurbInsideBottom As String
    Private _codePointCurbOutsideBottom As String
    Private _codePointBaseInsideBottom As String
    Private _codePointBaseOutsideBottom As String
    Private _codeLinkCurbTop As String
    Private _codeLinkDatum As String
    Private _codeShapeCurb As String
    Private _codeShapeBase As String

    ' Properties for input parameters
    Public Property Side() As Long
        Get
            ' The getter reads the live value from the long collection. Any exception, such as a
            ' missing key, yields SideDefault instead of propagating.
            Try
                _side = ParamsLong.Value("Side")
            Catch ex As Exception
                _side = SideDefault
            End Try

            Return _side
        End Get
        Set(ByVal Value As Long)
            ' The setter writes the value into the collection, and writes the default instead if
            ' Add throws. _side still takes the requested value in both cases, so the field and
            ' the stored parameter can differ after a failed Add.
            Try
                ParamsLong.Add("Side", Value)
            Catch ex As Exception
                ParamsLong.Add("Side", SideDefault)
            End Try
            _side = Value
        End Set
    End Property

    Public Property InsertionPoint() As Long
        Get
            Try
                ' This uses the same read-with-fallback pattern as Side. InsertionPoint 0 anchors
                ' the drawing at the curb lip, and any other value anchors it at the back of curb.
                _insertionPoint = ParamsLong.Value("InsertionPoint")
            Catch ex As Exception
                _insertionPoint = InsertionPointDefault
            End Try

            Return _insertionPoint
        End Get
        Set(ByVal Value As Long)
            Try
                ParamsLong.Add("InsertionPoint", Value)
            Catch ex As Exception
                ParamsLong.Add("InsertionPoint", InsertionPointDefault)
            End Try
            _insertionPoint = Value
        End Set
    End Property

    ' Properties for input parameter
    Public Property BaseDepth() As Double
        Get
            Try
                ' A BaseDepth at or below zero makes DrawImplement skip all five base points and
                ' the base shape.
                _baseDepth = ParamsDouble.Value("BaseDepth")
            Catch ex As Exception
                _baseDepth = BaseDepthDefault
            End Try

            Return _baseDepth
        End Get
        Set(ByVal Value As Double)
            Try
                ParamsDouble.Add("BaseDepth", Value)
            Catch ex As Exception
                ParamsDouble.Add("BaseDepth", BaseDepthDefault)
            End Try
            _baseDepth = Value
        End Set
    End Property

    ' Properties for input parameter
    Public Property BaseExtension() As Double
        Get
            Try
                ' BaseExtension is the distance, measured along aSlope, that the base runs past
                ' the outside bottom of the curb.
                _baseExtension = ParamsDouble.Value("BaseExtension")
            Catch ex As Exception
                _baseExtension = BaseExtensionDefault
            End Try

            Return _baseExtension
        End Get
        Set(ByVal Value As Double)
            Try
                ParamsDouble.Add("BaseExtension", Value)
            Catch ex As Exception
                ParamsDouble.Add("BaseExtension", BaseExtensionDefault)
            End Try
            _baseExtension = Value
        End Set
    End Property

    ' Properties for input parameter
    Public Property AdjacentLaneSlope() As Double
        Get
            Try
                ' The slope is stored under the key "AdjLaneSlope", which all three override
                ' methods also use. It is treated as a rise-over-run ratio, because
                ' CalculatePointBySlopeAndLength passes it straight to Math.Atan.
                _adjacentLaneSlope = ParamsDouble.Value("AdjLaneSlope")
            Catch ex As Exception
                _adjacentLaneSlope = AdjacentLaneSlopeDefault
            End Try

            Return _adjacentLaneSlope
        End Get
        Set(ByVal Value As Double)
            Try
                ParamsDouble.Add("AdjLaneSlope", Value)
            Catch ex As Exception
                ParamsDouble.Add("AdjLaneSlope", AdjacentLaneSlopeDefault)
            End Try
            _adjacentLaneSlope = Value
        End Set
    End Property

    ' Properties for input parameters
    Public Property SuperElevationType() As Long
        Get
            Try
                ' A nonzero SuperElevationType makes DrawImplement get the slope from
                ' FDOTSAUtilities.GetSuperElevation whenever the mode is not Layout. The value
                ' itself is passed to that call unchanged.
                _superElevationType = ParamsLong.Value("SuperElevationType")
            Catch ex As Exception
                _superElevationType = SuperElevationTypeDefault
            End Try

            Return _superElevationType
        End Get
        Set(ByVal Value As Long)
            Try
                ParamsLong.Add("SuperElevationType", Value)
            Catch ex As Exception
                ParamsLong.Add("SuperElevationType", SuperElevationTypeDefault)
            End Try
            _superElevationType = Value
        End Set
    End Property

    ' Properties for data access
    Public ReadOnly Property MyCorridorState() As Autodesk.Civil.Runtime.CorridorState
        Get
            ' The active document's corridor state is cached on first access. Later reads reuse
            ' that same object for the life of this instance, even if another document becomes
            ' active.
            If _corridorState Is Nothing Then
                _corridorState = CivilApplication.ActiveDocument.CorridorState
            End If
            Return _corridorState
        End Get
    End Property

    Public Property ParamsLong() As ParamLongCollection
        Get
            ' The getter always refetches from MyCorridorState rather than from the corridorState
            ' argument of the override methods. Every parameter property therefore goes through
            ' the cached active-document state.
            _paramsLong = MyCorridorState.ParamsLong
            Return _paramsLong
        End Get
        Set(ByVal Value As ParamLongCollection)
            _paramsLong = Value
        End Set
    End Property

    Public Property ParamsDouble() As ParamDoubleCollection
        Get
            _paramsDouble = MyCorridorState.ParamsDouble
            Return _paramsDouble
        End Get
        Set(ByVal Value As ParamDoubleCollection)
            _paramsDouble = Value
        End Set
    End Property

    Public Property ParamsString() As ParamStringCollection
        Get
            _paramsString = MyCorridorState.ParamsString
            Return _paramsString
        End Get
        Set(ByVal Value As ParamStringCollection)
            _paramsString = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointCurbLip() As String
        Get
            Try
                ' The code-string properties follow the same read and write fallback pattern as
                ' the numeric ones, using the string collection.
                _codePointCurbFlange = ParamsString.Value("CodePointCurbLip")
            Catch ex As Exception
                _codePointCurbFlange = CodePointCurbLipDefault
            End Try

            Return _codePointCurbFlange
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointCurbLip", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointCurbLip", CodePointCurbLipDefault)
            End Try
            _codePointCurbFlange = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointCurbFlowlineGutter() As String
        Get
            Try
                _codePointCurbFlowlineGutter = ParamsString.Value("CodePointCurbFlowlineGutter")
            Catch ex As Exception
                _codePointCurbFlowlineGutter = CodePointCurbFlowlineGutterDefault
            End Try

            Return _codePointCurbFlowlineGutter
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointCurbFlowlineGutter", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointCurbFlowlineGutter", CodePointCurbFlowlineGutterDefault)
            End Try
            _codePointCurbFlowlineGutter = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointCurbFace() As String
        Get
            Try
                _codePointCurbFace = ParamsString.Value("CodePointCurbFace")
            Catch ex As Exception
                _codePointCurbFace = CodePointCurbFaceDefault
            End Try

            Return _codePointCurbFace
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointCurbFace", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointCurbFace", CodePointCurbFaceDefault)
            End Try
            _codePointCurbFace = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointCurbBack() As String
        Get
            Try
                _codePointCurbBack = ParamsString.Value("CodePointCurbBack")
            Catch ex As Exception
                _codePointCurbBack = CodePointCurbBackDefault
            End Try

            Return _codePointCurbBack
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointCurbBack", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointCurbBack", CodePointCurbBackDefault)
            End Try
            _codePointCurbBack = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointCurbInsideBottom() As String
        Get
            Try
                _codePointCurbInsideBottom = ParamsString.Value("CodePointCurbInsideBottom")
            Catch ex As Exception
                _codePointCurbInsideBottom = CodePointCurbInsideBottomDefault
            End Try

            Return _codePointCurbInsideBottom
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointCurbInsideBottom", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointCurbInsideBottom", CodePointCurbInsideBottomDefault)
            End Try
            _codePointCurbInsideBottom = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointCurbOutsideBottom() As String
        Get
            Try
                ' This falls back to the same BottomCurb default code as
                ' CodePointCurbInsideBottom.
                _codePointCurbOutsideBottom = ParamsString.Value("CodePointCurbOutsideBottom")
            Catch ex As Exception
                _codePointCurbOutsideBottom = CodePointCurbOutsideBottomDefault
            End Try

            Return _codePointCurbOutsideBottom
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointCurbOutsideBottom", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointCurbOutsideBottom", CodePointCurbOutsideBottomDefault)
            End Try
            _codePointCurbOutsideBottom = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointBaseInsideBottom() As String
        Get
            Try
                _codePointBaseInsideBottom = ParamsString.Value("CodePointBaseInsideBottom")
            Catch ex As Exception
                _codePointBaseInsideBottom = CodePointBaseInsideBottomDefault
            End Try

            Return _codePointBaseInsideBottom
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointBaseInsideBottom", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointBaseInsideBottom", CodePointBaseInsideBottomDefault)
            End Try
            _codePointBaseInsideBottom = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodePointBaseOutsideBottom() As String
        Get
            Try
                _codePointBaseOutsideBottom = ParamsString.Value("CodePointBaseOutsideBottom")
            Catch ex As Exception
                _codePointBaseOutsideBottom = CodePointBaseOutsideBottomDefault
            End Try

            Return _codePointBaseOutsideBottom
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodePointBaseOutsideBottom", Value)
            Catch ex As Exception
                ParamsString.Add("CodePointBaseOutsideBottom", CodePointBaseOutsideBottomDefault)
            End Try
            _codePointBaseOutsideBottom = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodeLinkCurbTop() As String
        Get
            Try
                _codeLinkCurbTop = ParamsString.Value("CodeLinkCurbTop")
            Catch ex As Exception
                _codeLinkCurbTop = CodeLinkCurbTopDefault
            End Try

            Return _codeLinkCurbTop
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodeLinkCurbTop", Value)
            Catch ex As Exception
                ParamsString.Add("CodeLinkCurbTop", CodeLinkCurbTopDefault)
            End Try
            _codeLinkCurbTop = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodeLinkDatum() As String
        Get
            Try
                _codeLinkDatum = ParamsString.Value("CodeLinkDatum")
            Catch ex As Exception
                _codeLinkDatum = CodeLinkDatumDefault
            End Try

            Return _codeLinkDatum
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodeLinkDatum", Value)
            Catch ex As Exception
                ParamsString.Add("CodeLinkDatum", CodeLinkDatumDefault)
            End Try
            _codeLinkDatum = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodeShapeCurb() As String
        Get
            Try
                _codeShapeCurb = ParamsString.Value("CodeShapeCurb")
            Catch ex As Exception
                _codeShapeCurb = CodeShapeCurbDefault
            End Try

            Return _codeShapeCurb
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodeShapeCurb", Value)
            Catch ex As Exception
                ParamsString.Add("CodeShapeCurb", CodeShapeCurbDefault)
            End Try
            _codeShapeCurb = Value
        End Set
    End Property

    ' Properties for data access
    Public Property CodeShapeBase() As String
        Get
            Try
                _codeShapeBase = ParamsString.Value("CodeShapeBase")
            Catch ex As Exception
                _codeShapeBase = CodeShapeBaseDefault
            End Try

            Return _codeShapeBase
        End Get
        Set(ByVal Value As String)
            Try
                ParamsString.Add("CodeShapeBase", Value)
            Catch ex As Exception
                ParamsString.Add("CodeShapeBase", CodeShapeBaseDefault)
            End Try
            _codeShapeBase = Value
        End Set
    End Property

    ' Override methods
    Protected Overrides Sub GetInputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        ' These assignments only set backing fields. The getters reread from MyCorridorState, so
        ' the Add calls below go to that state's collections.
        ParamsLong = corridorState.ParamsLong
        ParamsDouble = corridorState.ParamsDouble
        ParamsString = corridorState.ParamsString

        ' Each parameter is registered so it exists before drawing. Side is registered with
        ' SideDefault. SuperElevationType is registered with whatever its property currently
        ' reads, which is 0 when no entry exists yet.
        ParamsLong.Add("Side", SideDefault)
        ParamsLong.Add("SuperElevationType", SuperElevationType)
        ParamsDouble.Add("AdjLaneSlope", AdjacentLaneSlopeDefault)
        ParamsDouble.Add("BaseDepth", BaseDepthDefault)
        ParamsDouble.Add("BaseExtension", BaseExtensionDefault)
        ' The twelve code strings are registered in the same order as the code properties, each
        ' with its CodesSpecific default.
        ParamsString.Add("CodePointCurbLip", CodePointCurbLipDefault)
        ParamsString.Add("CodePointCurbFlowlineGutter", CodePointCurbFlowlineGutterDefault)
        ParamsString.Add("CodePointCurbFace", CodePointCurbFaceDefault)
        ParamsString.Add("CodePointCurbBack", CodePointCurbBackDefault)
        ParamsString.Add("CodePointCurbInsideBottom", CodePointCurbInsideBottomDefault)
        ParamsString.Add("CodePointCurbOutsideBottom", CodePointCurbOutsideBottomDefault)
        ParamsString.Add("CodePointBaseInsideBottom", CodePointBaseInsideBottomDefault)
        ParamsString.Add("CodePointBaseOutsideBottom", CodePointBaseOutsideBottomDefault)
        ParamsString.Add("CodeLinkCurbTop", CodeLinkCurbTopDefault)
        ParamsString.Add("CodeLinkDatum", CodeLinkDatumDefault)
        ParamsString.Add("CodeShapeCurb", CodeShapeCurbDefault)
        ParamsString.Add("CodeShapeBase", CodeShapeBaseDefault)
    End Sub
    Protected Overrides Sub GetOutputParametersImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        ' Base-class outputs are registered first. The adjacent lane slope is then re-added with
        ' its current value and switched to output access.
        MyBase.GetOutputParametersImplement(corridorState)

        ' Add returns the IParam for the entry, which lets DisplayName and Access be set on it.
        Dim aLaneSlope As IParam = ParamsDouble.Add("AdjLaneSlope", AdjacentLaneSlope)
        aLaneSlope.DisplayName = "Adjacent Lane Slope"
        If aLaneSlope IsNot Nothing Then
            aLaneSlope.Access = ParamAccessType.Output
        End If
    End Sub

    ''' <summary>
    ''' DrawImplement reads every parameter from the passed corridor state, falling back to
    ''' defaults, and resolves the slope. It then builds six curb points and up to five base points
    ''' in one of two layouts, and closes them into a curb shape and, when BaseDepth &gt; 0, a base
    ''' shape. The point arrays are indexed by the int constants below, so a new point needs a
    ''' distinct index and a larger array.
    ''' </summary>
    Protected Overrides Sub DrawImplement(ByVal corridorState As Autodesk.Civil.Runtime.CorridorState)
        ' Parameters are read from the corridorState argument here, while the property setters
        ' used below write back through MyCorridorState.
        Dim aParamsLong As ParamLongCollection = corridorState.ParamsLong
        Dim aParamsDouble As ParamDoubleCollection = corridorState.ParamsDouble
        Dim aParamsString As ParamStringCollection = corridorState.ParamsString

        Dim aPoints As PointCollection = corridorState.Points
        Dim aLinks As LinkCollection = corridorState.Links
        Dim aShapes As ShapeCollection = corridorState.Shapes

        ' The curb array has six slots (indices 0 to 5) and the base array has five (0 to 4),
        ' because VB array bounds give the upper index.
        Dim aCurbPoints(5) As Point
        Dim aBasePoints(4) As Point

        ' These are fixed curb dimensions in drawing units. The lip sits 0.75 above the inside
        ' bottom, and the back of curb sits 1.0 above the outside bottom.
        Dim aCurbLipLength = 0.75, aBackCurbThickness = 1.0
        ' Links are collected in drawing order, so each list forms a closed loop that
        ' ShapeCollection.Add turns into a shape.
        Dim aCurbLinks As New List(Of Link), aBaseLinks As New List(Of Link)

        ' This small horizontal nudge goes on points that would otherwise sit straight above or
        ' below their neighbour. Those links get a 0.001 horizontal run instead of none.
        Dim aThickLine = 0.001
        ' sideSign is +1 for any Side other than 1, and -1 for Side 1. Every horizontal length and
        ' the slope are multiplied by it to mirror the section.
        Dim sideSign As Integer

        'Numbers for the point array
        Dim intCurbLip = 0, _
            intCurbFlowlineGutter = 1, _
            intCurbFace = 2, _
            intCurbBack = 3, _
            intCurbInsideBottom = 4, _
            intCurbOutsideBottom = 5, _
            intBaseTLOutside = 0, _
            intBaseBROutside = 1, _
            intBaseBRInside = 2, _
            intBaseBLInside = 3, _
            intBaseTLInside = 4

        ' Get parameters from the parameter sets
        Try
            ' Assigning through the properties writes each value back into the parameter
            ' collections as well as into the backing fields. A missing key lands on the default.
            InsertionPoint = aParamsLong.Value("InsertionPoint")
        Catch ex As Exception
            InsertionPoint = InsertionPointDefault
        End Try
        Try
            Side = aParamsLong.Value("Side")
        Catch ex As Exception
            Side = SideDefault
        End Try
        Try
            BaseDepth = aParamsDouble.Value("BaseDepth")
        Catch ex As Exception
            BaseDepth = BaseDepthDefault
        End Try
        Try
            BaseExtension = aParamsDouble.Value("BaseExtension")
        Catch ex As Exception
            BaseExtension = BaseExtensionDefault
        End Try
        Try
            SuperElevationType = aParamsLong.Value("SuperElevationType")
        Catch ex As Exception
            SuperElevationType = SuperElevationTypeDefault
        End Try
        Try
            AdjacentLaneSlope = aParamsDouble.Value("AdjLaneSlope")
        Catch ex As Exception
            AdjacentLaneSlope = AdjacentLaneSlopeDefault
        End Try

        Try
            ' Code strings are read the same way. The resulting properties feed FormatCodes for
            ' points and links, and ShapeCollection.Add for shapes.
            CodePointCurbLip = aParamsString.Value("CodePointCurbLip")
        Catch ex As Exception
            CodePointCurbLip = CodePointCurbLipDefault
        End Try
        Try
            CodePointCurbFlowlineGutter = aParamsString.Value("CodePointCurbFlowlineGutter")
        Catch ex As Exception
            CodePointCurbFlowlineGutter = CodePointCurbFlowlineGutterDefault
        End Try
        Try
            CodePointCurbFace = aParamsString.Value("CodePointCurbFace")
        Catch ex As Exception
            CodePointCurbFace = CodePointCurbFaceDefault
        End Try
        Try
            CodePointCurbBack = aParamsString.Value("CodePointCurbBack")
        Catch ex As Exception
            CodePointCurbBack = CodePointCurbBackDefault
        End Try
        Try
            CodePointCurbInsideBottom = aParamsString.Value("CodePointCurbInsideBottom")
        Catch ex As Exception
            CodePointCurbInsideBottom = CodePointCurbInsideBottomDefault
        End Try
        Try
            CodePointCurbOutsideBottom = aParamsString.Value("CodePointCurbOutsideBottom")
        Catch ex As Exception
            CodePointCurbOutsideBottom = CodePointCurbOutsideBottomDefault
        End Try
        Try
            CodePointBaseInsideBottom = aParamsString.Value("CodePointBaseInsideBottom")
        Catch ex As Exception
            CodePointBaseInsideBottom = CodePointBaseInsideBottomDefault
        End Try
        Try
            CodePointBaseOutsideBottom = aParamsString.Value("CodePointBaseOutsideBottom")
        Catch ex As Exception
            CodePointBaseOutsideBottom = CodePointBaseOutsideBottomDefault
        End Try
        Try
            CodeLinkCurbTop = aParamsString.Value("CodeLinkCurbTop")
        Catch ex As Exception
            CodeLinkCurbTop = CodeLinkCurbTopDefault
        End Try
        Try
            CodeLinkDatum = aParamsString.Value("CodeLinkDatum")
        Catch ex As Exception
            CodeLinkDatum = CodeLinkDatumDefault
        End Try
        Try
            CodeShapeCurb = aParamsString.Value("CodeShapeCurb")
        Catch ex As Exception
            CodeShapeCurb = CodeShapeCurbDefault
        End Try
        Try
            CodeShapeBase = aParamsString.Value("CodeShapeBase")
        Catch ex As Exception
            CodeShapeBase = CodeShapeBaseDefault
        End Try

        ' Only the exact value 1 mirrors the section; 0, 2 or any other Side draws it unmirrored.
        If Side = 1 Then
            sideSign = -1
        Else
            sideSign = 1
        End If

        ' The working database's transaction manager is used below to open the alignment for
        ' reading.
        Dim aDb As Database = HostApplicationServices.WorkingDatabase
        Dim aTM As Autodesk.AutoCAD.DatabaseServices.TransactionManager = aDb.TransactionManager

        ' Superelevation is looked up only when the corridor state is not in Layout mode. In
        ' Layout mode the AdjLaneSlope parameter is used as it stands.
        If (corridorState.Mode <> Autodesk.Civil.Runtime.CorridorMode.Layout) Then
            Dim origin As New PointInMem
            Dim aAlignmentId As ObjectId

            ' This call is relied on to fill aAlignmentId; only the alignment is used afterwards.
            FDOTSAUtilities.GetAlignmentAndOrigin(corridorState, aAlignmentId, origin)

            ' The alignment is opened read-only and passed to GetSuperElevation together with the
            ' Side and SuperElevationType values.
            Dim aAlignment As Alignment = CType(aTM.GetObject(aAlignmentId, OpenMode.ForRead, False), Alignment)
            ' With a nonzero type, the lane slope comes from the alignment's superelevation for
            ' this Side. If that call throws, AdjacentLaneSlope keeps the value read from the
            ' parameters.
            If SuperElevationType <> 0 Then
                Try
                    AdjacentLaneSlope = FDOTSAUtilities.GetSuperElevation(corridorState, aAlignment, Side, SuperElevationType)
                Catch ex As Exception

                End Try
            End If
        End If


        ' The slope is mirrored with the offsets. For example, AdjacentLaneSlope 0.02 with Side 1
        ' gives aSlope -0.02. Combined with the negated lengths, this flips only the horizontal
        ' step and keeps the vertical rise, so the section reflects about the origin.
        Dim aSlope = AdjacentLaneSlope * sideSign


        ' InsertionPoint 0 anchors the lip at the origin. With sideSign 1 and aSlope 0, the points
        ' are lip (0, 0), inside bottom (-0.001, -0.75), outside bottom (2.249, -0.75), back
        ' (2.248, 0.25), face (1.498, 0.1667) and flowline (1.497, 0).
        If InsertionPoint = 0 Then
            aCurbPoints(intCurbLip) = aPoints.Add(0, 0, FDOTSAUtilities.FormatCodes(CodePointCurbLip, ","))
            aCurbPoints(intCurbInsideBottom) = aPoints.Add(0 + (-aThickLine * sideSign), -aCurbLipLength,
                FDOTSAUtilities.FormatCodes(CodePointCurbInsideBottom, ","))
            ' The outside bottom lies 2.25 along the slope from the inside bottom. With aSlope
            ' 0.02 that is about 2.2496 across and 0.0450 up.
            Dim pocurbOutsideBottom = CalculatePointBySlopeAndLength(aCurbPoints(intCurbInsideBottom).Offset, aCurbPoints(intCurbInsideBottom).Elevation, aSlope, 2.25 * sideSign)
            aCurbPoints(intCurbOutsideBottom) = aPoints.Add(pocurbOutsideBottom.x, pocurbOutsideBottom.y,
                FDOTSAUtilities.FormatCodes(CodePointCurbOutsideBottom, ","))
            aCurbPoints(intCurbBack) = aPoints.Add(aCurbPoints(intCurbOutsideBottom).Offset + (-aThickLine * sideSign),
                aCurbPoints(intCurbOutsideBottom).Elevation + aBackCurbThickness,
                FDOTSAUtilities.FormatCodes(CodePointCurbBack, ","))
            ' The face is found 0.75 back along the slope from the back of curb and then dropped
            ' 0.0833. The flowline drops a further 0.1667, which brings it back to the lip
            ' elevation when aSlope is 0.
            Dim poBackCurb = CalculatePointBySlopeAndLength(aCurbPoints(intCurbBack).Offset, aCurbPoints(intCurbBack).Elevation, aSlope, -0.75 * sideSign)
            aCurbPoints(intCurbFace) = aPoints.Add(poBackCurb.x, poBackCurb.y - 0.0833,
                FDOTSAUtilities.FormatCodes(CodePointCurbFace, ","))
            aCurbPoints(intCurbFlowlineGutter) = aPoints.Add(aCurbPoints(intCurbFace).Offset + (-aThickLine * sideSign),
                aCurbPoints(intCurbFace).Elevation - 0.1667,
                FDOTSAUtilities.FormatCodes(CodePointCurbFlowlineGutter, ","))

            ' Draw base shape if depth > 0
            If BaseDepth > 0 Then
                ' The base points reuse the curb bottom coordinates but are separate point
                ' objects. All of them carry the Datum code taken directly from CodesSpecific.
                aBasePoints(intBaseTLOutside) = aPoints.Add(aCurbPoints(intCurbInsideBottom).Offset, aCurbPoints(intCurbInsideBottom).Elevation,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                aBasePoints(intBaseBROutside) = aPoints.Add(aCurbPoints(intCurbOutsideBottom).Offset, aCurbPoints(intCurbOutsideBottom).Elevation,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                ' The base runs BaseExtension along the slope beyond the outside bottom; at the
                ' defaults that is 0.333 further out. The two inner corners then drop BaseDepth
                ' below the top corners.
                Dim pobasePoint = CalculatePointBySlopeAndLength(aBasePoints(intBaseBROutside).Offset, aBasePoints(intBaseBROutside).Elevation, aSlope, BaseExtension * sideSign)
                aBasePoints(intBaseBRInside) = aPoints.Add(pobasePoint.x, pobasePoint.y,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                aBasePoints(intBaseBLInside) = aPoints.Add(aBasePoints(intBaseBRInside).Offset + (aThickLine * sideSign),
                    aBasePoints(intBaseBRInside).Elevation - BaseDepth,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                aBasePoints(intBaseTLInside) = aPoints.Add(aBasePoints(intBaseTLOutside).Offset + (-aThickLine * sideSign),
                    aBasePoints(intBaseTLOutside).Elevation - BaseDepth,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))

            End If

            ' Six links run lip, inside bottom, outside bottom, back, face, flowline and back to
            ' lip, closing the curb loop. The bottom link carries the datum code, the three top
            ' links carry the curb-top code, and the two side links carry none.
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbLip), aCurbPoints(intCurbInsideBottom), ""))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbInsideBottom), aCurbPoints(intCurbOutsideBottom),
                FDOTSAUtilities.FormatCodes(CodeLinkDatum, ",")))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbOutsideBottom), aCurbPoints(intCurbBack), ""))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbBack), aCurbPoints(intCurbFace),
                FDOTSAUtilities.FormatCodes(CodeLinkCurbTop, ",")))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbFace), aCurbPoints(intCurbFlowlineGutter),
                FDOTSAUtilities.FormatCodes(CodeLinkCurbTop, ",")))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbFlowlineGutter), aCurbPoints(intCurbLip),
                FDOTSAUtilities.FormatCodes(CodeLinkCurbTop, ",")))
        Else
            ' Any nonzero InsertionPoint anchors the back of curb at the origin and builds toward
            ' the lip. With sideSign 1 and aSlope 0, the points are back (0, 0), outside bottom
            ' (-0.001, -1), inside bottom (2.249, -1), lip (2.248, -0.25), flowline (0.749, -0.25)
            ' and face (0.748, -0.0833).
            aCurbPoints(intCurbBack) = aPoints.Add(0, 0, FDOTSAUtilities.FormatCodes(CodePointCurbBack, ","))
            aCurbPoints(intCurbOutsideBottom) = aPoints.Add(aCurbPoints(intCurbBack).Offset + (-aThickLine * sideSign),
                aCurbPoints(intCurbBack).Elevation - aBackCurbThickness,
                FDOTSAUtilities.FormatCodes(CodePointCurbOutsideBottom, ","))
            Dim pocurbInsideBottom = CalculatePointBySlopeAndLength(aCurbPoints(intCurbOutsideBottom).Offset, aCurbPoints(intCurbOutsideBottom).Elevation, aSlope, 2.25 * sideSign)
            aCurbPoints(intCurbInsideBottom) = aPoints.Add(pocurbInsideBottom.x, pocurbInsideBottom.y,
                FDOTSAUtilities.FormatCodes(CodePointCurbInsideBottom, ","))
            aCurbPoints(intCurbLip) = aPoints.Add(aCurbPoints(intCurbInsideBottom).Offset + (-aThickLine * sideSign),
                aCurbPoints(intCurbInsideBottom).Elevation + aCurbLipLength,
                FDOTSAUtilities.FormatCodes(CodePointCurbLip, ","))
            ' The flowline sits 1.5 minus the 0.001 nudge, that is 1.499, back along the slope
            ' from the lip.
            Dim pocurbFlowline = CalculatePointBySlopeAndLength(aCurbPoints(intCurbLip).Offset, aCurbPoints(intCurbLip).Elevation, aSlope, -(1.5 - aThickLine) * sideSign)
            aCurbPoints(intCurbFlowlineGutter) = aPoints.Add(pocurbFlowline.x, pocurbFlowline.y,
                FDOTSAUtilities.FormatCodes(CodePointCurbFlowlineGutter, ","))
            aCurbPoints(intCurbFace) = aPoints.Add(aCurbPoints(intCurbFlowlineGutter).Offset + (-aThickLine * sideSign),
                aCurbPoints(intCurbFlowlineGutter).Elevation + 0.1667,
                FDOTSAUtilities.FormatCodes(CodePointCurbFace, ","))

            ' Draw base shape if depth > 0
            If BaseDepth > 0 Then
                aBasePoints(intBaseTLOutside) = aPoints.Add(aCurbPoints(intCurbInsideBottom).Offset, aCurbPoints(intCurbInsideBottom).Elevation,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                aBasePoints(intBaseBROutside) = aPoints.Add(aCurbPoints(intCurbOutsideBottom).Offset, aCurbPoints(intCurbOutsideBottom).Elevation,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                ' Here the extension uses a negated length, so with sideSign 1 the inner base
                ' corner lies beyond the outside bottom, away from the lip. At the defaults, an
                ' outside bottom at -0.001 puts that corner at -0.334.
                Dim pobasePoint = CalculatePointBySlopeAndLength(aBasePoints(intBaseBROutside).Offset, aBasePoints(intBaseBROutside).Elevation, aSlope, -BaseExtension * sideSign)
                aBasePoints(intBaseBRInside) = aPoints.Add(pobasePoint.x, pobasePoint.y,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                ' These nudges use the opposite signs to the InsertionPoint 0 branch, matching the
                ' reversed extension direction.
                aBasePoints(intBaseBLInside) = aPoints.Add(aBasePoints(intBaseBRInside).Offset + (-aThickLine * sideSign),
                    aBasePoints(intBaseBRInside).Elevation - BaseDepth,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))
                aBasePoints(intBaseTLInside) = aPoints.Add(aBasePoints(intBaseTLOutside).Offset + (aThickLine * sideSign),
                    aBasePoints(intBaseTLOutside).Elevation - BaseDepth,
                    FDOTSAUtilities.FormatCodes(CodesSpecific.Codes.Datum.Code, ","))

            End If

            ' Links trace back, outside bottom, inside bottom, lip, flowline, face and back to the
            ' back of curb. In this layout the curb-top code goes on the first three links and the
            ' datum code on the flowline-to-face link.
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbBack), aCurbPoints(intCurbOutsideBottom),
                FDOTSAUtilities.FormatCodes(CodeLinkCurbTop, ",")))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbOutsideBottom), aCurbPoints(intCurbInsideBottom),
                FDOTSAUtilities.FormatCodes(CodeLinkCurbTop, ",")))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbInsideBottom), aCurbPoints(intCurbLip),
                FDOTSAUtilities.FormatCodes(CodeLinkCurbTop, ",")))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbLip), aCurbPoints(intCurbFlowlineGutter), ""))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbFlowlineGutter), aCurbPoints(intCurbFace),
                FDOTSAUtilities.FormatCodes(CodeLinkDatum, ",")))
            aCurbLinks.Add(aLinks.Add(aCurbPoints(intCurbFace), aCurbPoints(intCurbBack), ""))
        End If
        ' The curb shape is built from the six links in loop order. It takes CodeShapeCurb as
        ' given, without FormatCodes.
        aShapes.Add(aCurbLinks.ToArray, CodeShapeCurb)
        ' This is the same condition used when creating the base points, so aBasePoints is read
        ' only when all five entries were filled. The five links close TLOutside, BROutside,
        ' BRInside, BLInside and TLInside back to TLOutside.
        If BaseDepth > 0 Then
            aBaseLinks.Add(aLinks.Add(aBasePoints(intBaseTLOutside), aBasePoints(intBaseBROutside), ""))
            aBaseLinks.Add(aLinks.Add(aBasePoints(intBaseBROutside), aBasePoints(intBaseBRInside),
                FDOTSAUtilities.FormatCodes(CodeLinkDatum, ",")))
            aBaseLinks.Add(aLinks.Add(aBasePoints(intBaseBRInside), aBasePoints(intBaseBLInside), ""))
            aBaseLinks.Add(aLinks.Add(aBasePoints(intBaseBLInside), aBasePoints(intBaseTLInside), ""))
            aBaseLinks.Add(aLinks.Add(aBasePoints(intBaseTLInside), aBasePoints(intBaseTLOutside), ""))
            aShapes.Add(aBaseLinks.ToArray, CodeShapeBase)
        End If
    End Sub

    ''' <summary>
    ''' This overload gives the same result as the offset/elevation overload, starting from
    ''' startingPoint.x and startingPoint.y.
    ''' </summary>
    Private Function CalculatePointBySlopeAndLength(startingPoint As CurbPoint, slope As Double, length As Double) As CurbPoint
        Dim newPoint As New CurbPoint

        Dim oldX As Double = startingPoint.x
        Dim oldY As Double = startingPoint.y

        Dim angle As Double = 0.0
        ' The slope is treated as rise over run, so Math.Atan turns it into the angle of the
        ' sloped line; 0.02 gives about 0.02 radians.
        angle = Math.Atan(slope)

        Dim dX As Double
        Dim dY As Double
        Dim degree = (slope / 100.0 / 6.2832)

        ' The length is measured along the slope, not horizontally, and its sign picks the
        ' direction. At slope 0.02, a length of 2.25 moves about 2.2496 across and 0.0450 up,
        ' while -2.25 moves the same amounts left and down.
        dX = length * Math.Cos(angle)
        dY = length * Math.Sin(angle)

        newPoint.x = oldX + dX
        newPoint.y = oldY + dY

        Return newPoint
    End Function
    ''' <summary>
    ''' This overload returns the point reached by going length along a line of the given slope from
    ''' (offset, elevation). DrawImplement uses it for every sloped point.
    ''' </summary>
    Private Function CalculatePointBySlopeAndLength(offset As Double, elevation As Double, slope As Double, length As Double) As CurbPoint
        Dim newPoint As New CurbPoint

        Dim oldX As Double = offset
        Dim oldY As Double = elevation

        Dim angle As Double = 0.0
        ' Atan keeps the angle between -π/2 and π/2, so the cosine is positive and the horizontal
        ' step always has the sign of length.
        angle = Math.Atan(slope)

        Dim dX As Double
        Dim dY As Double
        Dim degree = (slope / 100.0 / 6.2832)

        dX = length * Math.Cos(angle)
        dY = length * Math.Sin(angle)

        newPoint.x = oldX + dX
        newPoint.y = oldY + dY

        Return newPoint
    End Function

    ''' <summary>
    ''' This is a plain x/y pair returned by the slope helpers. x is used as the offset and y as the
    ''' elevation when passed to PointCollection.Add.
    ''' </summary>
    Public Structure CurbPoint
        Public x, y As Double
    End Structure

End Class
