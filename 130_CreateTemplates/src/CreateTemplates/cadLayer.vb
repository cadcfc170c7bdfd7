' Holds one layer's settings as seven plain values (name, integer color, line style, double line
' weight, plot flag, description and plot style), filled either all at once by the seven-argument
' constructor or one property at a time after the empty constructor.
Namespace CreateTemplates
Friend Class cadLayer

    ''' <summary>
    ''' Each property reads and writes its field directly with no check or conversion, so values
    ''' such as a negative weight or an empty name are kept as given.
    ''' </summary>
    Private layerNameField As String
    Private layerColorField As Integer
    Private layerLineStyleField As String
    Private layerLineWeightField As Double
    Private layerPlotField As Boolean
    Private layerDescriptionField As String
    Private plotStyleField As String

    Public Property LayerColor() As Integer
        Get
            Return Me.layerColorField
        End Get
        Set(ByVal value As Integer)
            Me.layerColorField = value
        End Set
    End Property

    Public Property LayerLineStyle() As String
        Get
            Return Me.layerLineStyleField
        End Get
        Set(ByVal value As String)
            Me.layerLineStyleField = value
        End Set
    End Property

    Public Property LayerLineWeight() As Double
        Get
            Return Me.layerLineWeightField
        End Get
        Set(ByVal value As Double)
            Me.layerLineWeightField = value
        End Set
    End Property

    Public Property LayerName() As String
        Get
            Return Me.layerNameField
        End Get
        Set(ByVal value As String)
            Me.layerNameField = value
        End Set
    End Property
    Public Property LayerPlot() As Boolean
        Get
            Return Me.layerPlotField
        End Get
        Set(ByVal value As Boolean)
            Me.layerPlotField = value
        End Set
    End Property
    Public Property LayerDescription() As String
        Get
            Return Me.layerDescriptionField
        End Get
        Set(ByVal value As String)
            Me.layerDescriptionField = value
        End Set
    End Property
    ''' <summary>
    ''' This property's backing field is named without the "layer" prefix the other fields use.
    ''' </summary>
    Public Property LayerPlotStyle() As String
        Get
            Return Me.plotStyleField
        End Get
        Set(ByVal value As String)
            Me.plotStyleField = value
        End Set
    End Property

    ''' <summary>
    ''' Each argument is stored unchanged through its property, so callers must pass them in this
    ''' order: name, color, style, weight, plot, description, plot style.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal color As Integer, ByVal style As String, ByVal weight As Double, ByVal plot As Boolean, ByVal description As String, ByVal plotstyle As String)
        Me.LayerName = name
        Me.LayerColor = color
        Me.LayerLineStyle = style
        Me.LayerLineWeight = weight
        Me.LayerPlot = plot
        Me.LayerDescription = description
        Me.LayerPlotStyle = plotstyle
    End Sub

    ''' <summary>
    ''' Strings stay Nothing, color and weight stay zero and plot stays False until their properties
    ''' are set.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
End Namespace
