' Holds the options for placing area labels, loads them from the VB registry settings store when
' constructed and writes them back in SaveSettings. The constructor must run GetSettings before it
' copies the text layer and reads the layer, text style and leader style tables into
' name-to-ObjectId dictionaries, since the copy uses the loaded layer name. The ObjectID
' properties resolve stored names against those dictionaries with fixed fallbacks, and the
' annotation-state properties pass the resolved ids on to AcadUtils. The shared unit properties
' read the active Civil document and fall back to imperial defaults when it can't be read. Readout
' pairs a display name with an area unit.
Imports Autodesk.AutoCAD.DatabaseServices
Imports AF = Autodesk.Civil.ApplicationServices.CivilApplication
Imports Cmmn = PELTELIN.CADD.Standards.Common
Imports gData = PELTELIN.CADD.Standards.Data
Imports gCmmn = PELTELIN.CADD.Standards.CADApplication

Namespace EntityManager
Public Class ClassLabelSettings

    ''' <summary>
    ''' Filled in the constructor; the ObjectID properties search sorted copies of these, so
    ''' assigning a new dictionary through its property changes what they resolve.
    ''' </summary>
    Private _layerDictionary As IDictionary(Of String, ObjectId) = New Dictionary(Of String, ObjectId)
    Private _textStyleDictionary As IDictionary(Of String, ObjectId) = _
        New Dictionary(Of String, ObjectId)
    Private _leaderStyleDictionary As IDictionary(Of String, ObjectId) = New Dictionary(Of String, ObjectId)

    ''' <summary>
    ''' These initial values last only until GetSettings runs; its default for an absent height key
    ''' is 1.0, so a fresh store gives 1.0, not 12.
    ''' </summary>
    Private _height As Double = 12#
    Private _layer As String = "TextLabel"
    Private _leaderStyle As String = "PELTELINLabel-2Line"
    Private _textStyle As String = "PELTELIN"
    Private _rotation As Double = 0.0#
    Private _precision As Integer = 0
    ''' <summary>
    ''' Stored as Integer; the Readout property converts to and from AreaUnitType.
    ''' </summary>
    Private _readout As Integer = Autodesk.Civil.AreaUnitType.SquareYards

    ''' <summary>
    ''' No initializer, so these are Nothing until GetSettings supplies "ID " and an empty string as
    ''' defaults for absent keys.
    ''' </summary>
    Private _iDPrefix As String
    Private _areaPrefix As String
    Private _drawAreaText As Boolean = False
    Private _autoLayer As Boolean = False

    Public Property LayerDictionary() As IDictionary(Of String, ObjectId)
        Get
            Return _layerDictionary
        End Get
        Set(ByVal value As IDictionary(Of String, ObjectId))
            _layerDictionary = value
        End Set
    End Property

    Public Property TextStyleDictionary() As IDictionary(Of String, ObjectId)
        Get
            Return _textStyleDictionary
        End Get
        Set(ByVal value As IDictionary(Of String, ObjectId))
            _textStyleDictionary = value
        End Set
    End Property

    Public Property LeaderStyleDictionary() As IDictionary(Of String, ObjectId)
        Get
            Return _leaderStyleDictionary
        End Get
        Set(ByVal value As IDictionary(Of String, ObjectId))
            _leaderStyleDictionary = value
        End Set
    End Property

    ''' <summary>
    ''' GetSettings runs first so TextLayer holds the stored name when CopyLayerLocal receives it,
    ''' and the layer dictionary is read only after that call.
    ''' </summary>
    Public Sub New()
        GetSettings()
        moduleLayers.CopyLayerLocal(TextLayer)

        LayerDictionary = AcadUtils.GetLayers(False)
        TextStyleDictionary = AcadUtils.GetTextStyles
        LeaderStyleDictionary = AcadUtils.GetLeaderStyles
    End Sub
    Public Property TextHeight() As Double
        Get
            Return _height
        End Get
        Set(ByVal Value As Double)
            _height = Value
        End Set
    End Property

    Public Property TextLayer() As String
        Get
            Return _layer
        End Get
        Set(ByVal Value As String)
            _layer = Value
        End Set
    End Property

    Public Property LeaderStyle() As String
        Get
            Return _leaderStyle
        End Get
        Set(ByVal Value As String)
            _leaderStyle = Value
        End Set
    End Property

    Public Property TextStyle() As String
        Get
            Return _textStyle
        End Get
        Set(ByVal Value As String)
            _textStyle = Value
        End Set
    End Property

    Public Property TextRotation() As Double
        Get
            Return _rotation
        End Get
        Set(ByVal Value As Double)
            _rotation = Value
        End Set
    End Property

    Public Property Precision() As Integer
        Get
            Return _precision
        End Get
        Set(ByVal Value As Integer)
            _precision = Value
        End Set
    End Property

    Public Property Readout() As Autodesk.Civil.AreaUnitType
        Get
            Return _readout
        End Get
        Set(ByVal Value As Autodesk.Civil.AreaUnitType)
            _readout = Value
        End Set
    End Property

    Public Property IDPrefix() As String
        Get
            Return _iDPrefix
        End Get
        Set(ByVal Value As String)
            _iDPrefix = Value
        End Set
    End Property

    Public Property AreaPrefix() As String
        Get
            Return _areaPrefix
        End Get
        Set(ByVal Value As String)
            _areaPrefix = Value
        End Set
    End Property

    Public Property DrawAreaText() As Boolean
        Get
            Return _drawAreaText
        End Get
        Set(ByVal Value As Boolean)
            _drawAreaText = Value
        End Set
    End Property

    Public Property AutoLayer() As Boolean
        Get
            Return _autoLayer
        End Get
        Set(ByVal Value As Boolean)
            _autoLayer = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the active drawing's unit, or Feet when there is no active Civil document or reading
    ''' the setting throws for any reason.
    ''' </summary>
    Public Shared ReadOnly Property DrawingUnits() As Autodesk.Civil.Settings.DrawingUnitType

        Get

            'Imperial Standard drawing units
            Dim DefaultDrawingUnitType As Autodesk.Civil.Settings.DrawingUnitType = _
                Autodesk.Civil.Settings.DrawingUnitType.Feet

            'Get the drawing unit settings from the drawing
            Try
                DefaultDrawingUnitType = _
                    AF.ActiveDocument.Settings.DrawingSettings.UnitZoneSettings.DrawingUnits
            Catch
            End Try

            Return DefaultDrawingUnitType

        End Get
    End Property

    ''' <summary>
    ''' Same pattern for area: the drawing's ambient area unit, or SquareYards when it can't be
    ''' read.
    ''' </summary>
    Public Shared ReadOnly Property AmbientUnits() As Autodesk.Civil.AreaUnitType

        Get

            'Imperial Standard area units
            Dim DefaultAmbientUnitType As Autodesk.Civil.AreaUnitType = _
                Autodesk.Civil.AreaUnitType.SquareYards

            'Get the area unit settings from the drawing
            Try
                DefaultAmbientUnitType = _
                AF.ActiveDocument.Settings.DrawingSettings. _
                    AmbientSettings.Area.Unit.Value
            Catch
            End Try

            Return DefaultAmbientUnitType

        End Get
    End Property

    ''' <summary>
    ''' Turns an area unit into its label text, for example SquareFeet into "SF". Nothing for an
    ''' enum is its zero value, so omitting UnitType and passing the member whose value is zero both
    ''' use AmbientUnits. A value that matches no Case returns "Unknown".
    ''' </summary>
    Public Shared ReadOnly Property Units(Optional ByVal UnitType As Autodesk.Civil.AreaUnitType = Nothing) As String
        Get
            Units = "Unknown"

            Dim myDefaultUnitType As Autodesk.Civil.AreaUnitType

            Try
                'Set the ambient units
                If UnitType <> Nothing Then

                    myDefaultUnitType = UnitType

                Else

                    myDefaultUnitType = AmbientUnits

                End If

                Select Case myDefaultUnitType
                    Case Autodesk.Civil.AreaUnitType.Acres
                        Units = "AC"
                    Case Autodesk.Civil.AreaUnitType.Hectares
                        Units = "Hectare"
                    Case Autodesk.Civil.AreaUnitType.SquareFeet
                        Units = "SF"
                    Case Autodesk.Civil.AreaUnitType.SquareKilometers
                        Units = "Square Kilometers"
                    Case Autodesk.Civil.AreaUnitType.SquareMeters
                        Units = "Square Meters"
                    Case Autodesk.Civil.AreaUnitType.SquareMiles
                        Units = "Square Miles"
                    Case Autodesk.Civil.AreaUnitType.SquareYards
                        Units = "SY"
                    Case Autodesk.Civil.Settings.DrawingUnitType.Feet
                        Units = "FT"
                    Case Autodesk.Civil.Settings.DrawingUnitType.Meters
                        Units = "Meters"
                End Select

            Catch
            End Try

        End Get

    End Property

    ''' <summary>
    ''' Uses the id chosen by TextStyleObjectID, so its fallbacks decide which style's annotative
    ''' state is reported.
    ''' </summary>
    Public ReadOnly Property TextAnnotationState() As AnnotativeStates
        Get
            Return AcadUtils.GetTextAnnotationState(Me.TextStyleObjectID)
        End Get
    End Property

    Public ReadOnly Property LeaderAnnotationState() As AnnotativeStates
        Get
            Return AcadUtils.GetLeaderAnnotationState(Me.LeaderStyleObjectId)
        End Get
    End Property

    ''' <summary>
    ''' Looks up the LeaderStyle name, then "Standard", then takes the first name in sorted order;
    ''' for names {"Box","Arrow"} with neither match it returns Arrow's id. The sorted copy is
    ''' rebuilt on every read and looks up with its own default comparer, not the source
    ''' dictionary's. An empty dictionary makes First throw InvalidOperationException.
    ''' </summary>
    Public ReadOnly Property LeaderStyleObjectId() As ObjectId
        Get
            Dim _sortedLeaderStyles As New SortedDictionary(Of String, ObjectId)(_leaderStyleDictionary)
            Dim _styleId As ObjectId = Nothing
            If Not _sortedLeaderStyles.TryGetValue(LeaderStyle, _styleId) Then
                If Not _sortedLeaderStyles.TryGetValue("Standard", _styleId) Then
                    _styleId = _sortedLeaderStyles.First.Value
                End If
            End If
            Return _styleId
        End Get
    End Property

    ''' <summary>
    ''' Same three-step lookup as LeaderStyleObjectId, applied to the TextStyle name.
    ''' </summary>
    Public ReadOnly Property TextStyleObjectID() As ObjectId
        Get
            Dim _sortedTextStyles As New SortedDictionary(Of String, ObjectId)(_textStyleDictionary)
            Dim _styleId As ObjectId
            If Not _sortedTextStyles.TryGetValue(TextStyle, _styleId) Then
                If Not _sortedTextStyles.TryGetValue("Standard", _styleId) Then
                    _styleId = _sortedTextStyles.First.Value
                End If

            End If
            Return _styleId
        End Get
    End Property


    ''' <summary>
    ''' Same lookup for layers, but the second choice is layer "0" rather than "Standard".
    ''' </summary>
    Public ReadOnly Property TextLayerObjectID() As ObjectId
        Get
            Dim _sortedLayers As New SortedDictionary(Of String, ObjectId)(_layerDictionary)
            Dim _layerId As ObjectId
            If Not _sortedLayers.TryGetValue(TextLayer, _layerId) Then
                If Not _sortedLayers.TryGetValue("0", _layerId) Then
                    _layerId = _sortedLayers.First.Value
                End If
            End If
            Return _layerId
        End Get
    End Property

    ''' <summary>
    ''' Reads each value from the "LabelSettings" section of the app's stored settings, using the
    ''' shown default when a key is absent. One Try covers every step, so a value that fails
    ''' conversion, such as DrawAreaText stored as "yes", ends the reading there and leaves the
    ''' later properties at their field values, with no message.
    ''' </summary>
    Private Sub GetSettings()

        Try
            TextHeight = ReadDouble(GetSetting(AppName, "LabelSettings", "Height", "1.0"))
            TextLayer = GetSetting(AppName, "LabelSettings", "Layer", "TextLabel")
            LeaderStyle = GetSetting(AppName, "LabelSettings", "LeaderStyle", "PELTELINLabel-2Line")
            TextStyle = GetSetting(AppName, "LabelSettings", "TextStyle", "PELTELIN")
            TextRotation = ReadDouble(GetSetting(AppName, "LabelSettings", "Rotation", "0.0"))
            ' Val takes the leading number of the text, so "3abc" gives 3 and text with no leading
            ' number gives 0; the result is then converted to the enum.
            Me.Readout = Val(GetSetting(AppName, "LabelSettings", "Readout", 93))
            ' The default comes from the active drawing's ambient area precision. With no Civil
            ' document the current Precision value is the default.
            Dim precisionDefault As String = Precision.ToString
            Try
                precisionDefault = CType(Autodesk.Civil.ApplicationServices.CivilApplication.ActiveDocument.Settings. _
            DrawingSettings.AmbientSettings.Area.Precision.Value, String)
            Catch
            End Try
            ' Val here too: a stored "2" gives 2, and an empty or non-numeric value gives 0.
            Precision = Val(GetSetting(AppName, "LabelSettings", "Precision", precisionDefault))
            IDPrefix = GetSetting(AppName, "LabelSettings", "IDPrefix", "ID ")
            AreaPrefix = GetSetting(AppName, "LabelSettings", "AreaPrefix", "")
            ' Converting a string to Boolean accepts "True" or "False" in any case and numeric
            ' text, where nonzero is True; other text throws and ends GetSettings.
            DrawAreaText = CType( _
                GetSetting(AppName, "LabelSettings", "DrawAreaText", _
                "False"), Boolean)
            AutoLayer = CType( _
                GetSetting(AppName, "LabelSettings", "AutoLayer", _
                "False"), Boolean)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Parses with the current culture first and falls back to Val, which always treats a period as
    ''' the decimal point. Under a culture with a comma decimal, "1,5" parses directly to 1.5, while
    ''' "1.5" fails TryParse, since Float style allows no group separators, and Val returns 1.5.
    ''' </summary>
    Private Shared Function ReadDouble(ByVal text As String) As Double
        Dim result As Double
        If Double.TryParse(text, System.Globalization.NumberStyles.Float, _
            System.Globalization.CultureInfo.CurrentCulture, result) Then
            Return result
        End If
        Return Val(text)
    End Function

    ''' <summary>
    ''' Writes each property as text under the keys GetSettings reads. Doubles use current-culture
    ''' ToString, which ReadDouble parses back; Readout and the two flags convert implicitly, giving
    ''' the enum's number and "True" or "False", which Val and the Boolean conversion read back. An
    ''' exception stops the remaining writes with no message.
    ''' </summary>
    Public Sub SaveSettings()
        Try
            SaveSetting(AppName, "LabelSettings", "Height", _
                TextHeight.ToString)
            SaveSetting(AppName, "LabelSettings", "Layer", _
                TextLayer)
            SaveSetting(AppName, "LabelSettings", "LeaderStyle", _
                LeaderStyle)
            SaveSetting(AppName, "LabelSettings", "TextStyle", _
                TextStyle)
            SaveSetting(AppName, "LabelSettings", "Rotation", _
                TextRotation.ToString)
            SaveSetting(AppName, "LabelSettings", "Precision", _
                Precision.ToString)
            SaveSetting(AppName, "LabelSettings", "Readout", _
                Readout)
            SaveSetting(AppName, "LabelSettings", "IDPrefix", _
                IDPrefix)
            SaveSetting(AppName, "LabelSettings", "AreaPrefix", _
                AreaPrefix)
            SaveSetting(AppName, "LabelSettings", "DrawAreaText", _
                DrawAreaText)
            SaveSetting(AppName, "LabelSettings", "AutoLayer", _
                AutoLayer)
        Catch ex As Exception

        End Try

    End Sub

End Class

Public Class Readout

    Private _name As String
    Private _value As Autodesk.Civil.AreaUnitType

    ''' <summary>
    ''' Takes Object arguments and converts them on assignment, so an argument that can't convert to
    ''' String or AreaUnitType throws here.
    ''' </summary>
    Public Sub New(ByVal name As Object, ByVal value As Object)
        _name = name
        _value = value
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Value() As Autodesk.Civil.AreaUnitType
        Get
            Return _value
        End Get
    End Property
End Class

End Namespace
