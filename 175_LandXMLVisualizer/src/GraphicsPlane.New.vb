''' <summary>
''' GraphicsPlane's constructor: the object and view lists, pens, brushes and font family the
''' drawing code uses are made before InitializeComponent, because setting the control's size
''' there already raises Resize and a redraw.
''' </summary>
Partial Class GraphicsPlane

    Public Sub New()
        drawObjects = New ArrayList
        viewArray = New ArrayList
        _crossSectionObjects = New ArrayList
        _CurrentObject = New List(Of DrawObject)
        cmd = CommandState.NONE

        linePen = New Pen(Color.White, 1)
        arcPen = New Pen(Color.White, 1)
        spiralPen = New Pen(Color.White, 1)
        currentPen = New Pen(Color.White, 1)
        pointPen = New Pen(Color.Red, 1)
        gridPen = New Pen(Color.DimGray, 1)
        gridBrush = New SolidBrush(Color.DimGray)
        actionPen = New Pen(Color.Yellow, 1)
        actionBrush = New SolidBrush(Color.Yellow)
        cursorBrush = New SolidBrush(Color.Yellow)
        pointBrush = New SolidBrush(Color.Red)
        labelFontFamily = FontFamily.GenericSansSerif
        labelFont = New Font(labelFontFamily, 10, FontStyle.Regular, GraphicsUnit.Pixel)

        InitializeComponent()
    End Sub

End Class
