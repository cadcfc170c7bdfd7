Imports System.Runtime.InteropServices
Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports DrawBlockToolUserControlsCore
Imports TalvoVio
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The annotation-scale control on a form of its own, as 059's CreateAnnotationScaleForm hosts it, over a drawing opened
''' in acad.exe's dispatch: OK adds the scale to the drawing (126's Scales) and closes the form; Cancel only closes it.
''' </summary>
Public Class AnnotationScaleControlTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets a fresh drawing path, and Dispose deletes the file.
    ''' </summary>
    Private ReadOnly Drawing As String = Path.Combine(Path.GetTempPath(), "scale125-" & Guid.NewGuid().ToString("N") & ".dwg")

    <DllImport("libX11")> Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")> Private Shared Function XDefaultRootWindow(display As IntPtr) As IntPtr
    End Function
    <DllImport("libX11")> Private Shared Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    End Function
    <DllImport("libX11")> Private Shared Function XChangeProperty(display As IntPtr, window As IntPtr, [property] As IntPtr, type As IntPtr, format As Integer, mode As Integer, ByRef data As IntPtr, count As Integer) As Integer
    End Function
    <DllImport("libX11")> Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function

    ''' <summary>Names the form active as a window manager would (none runs under Xvfb; the control closes Form.ActiveForm).</summary>
    Private Shared Sub Activate(form As Form)
        ' Without a window manager, Form.ActiveForm stays empty. Writing the form's handle into
        ' the root window's _NET_ACTIVE_WINDOW property lets Mono's WinForms see the form as
        ' active.
        Dim display = XOpenDisplay(IntPtr.Zero)
        Dim window = form.Handle
        XChangeProperty(display, XDefaultRootWindow(display), XInternAtom(display, "_NET_ACTIVE_WINDOW", False), New IntPtr(33), 32, 0, window, 1)
        XCloseDisplay(display)
        ' Pumps messages so the form takes in the property change before the control looks up the
        ' active form.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Saves a new empty database to the temp path, then runs an acad session with an OPEN command
    ''' for it. Each test then works on the scales of that freshly opened drawing.
    ''' </summary>
    Public Sub New()
        Using db As New Database(True, True)
            db.SaveAs(Drawing, DwgVersion.Current)
        End Using
        Dim session As New AcadSession(New StringReader("OPEN " & Drawing), New StringWriter())
        session.Run()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(Drawing)
    End Sub

    ''' <summary>
    ''' The form is shown and activated before the control is returned, because OK and Cancel close
    ''' whichever form is active.
    ''' </summary>
    Private Shared Function Host() As (Form, CreateAnnotationScaleControl)
        Dim control As New CreateAnnotationScaleControl With {.Dock = DockStyle.Fill}
        Dim form As New Form
        form.Controls.Add(control)
        form.Show()
        Activate(form)
        Return (form, control)
    End Function

    ''' <summary>
    ''' GetAnnotationScales refills Scales.Collection from the drawing first, so each call reflects
    ''' the drawing's current scales.
    ''' </summary>
    Private Shared Function ScaleNames() As String()
        Scales.GetAnnotationScales()
        Return Scales.Collection.Select(Function(s) s.ScaleName).ToArray()
    End Function

    <Fact>
    Public Sub Ok_AddsTheScaleAtOneToOneByDefaultAndCloses()
        Dim before = ScaleNames()
        Dim hosted = Host()
        Dim form = hosted.Item1, control = hosted.Item2
        ' Paper units start at 1, so the scale is 1 paper unit to the 40 drawing units typed
        ' below.
        Assert.Equal("1", ModalDriver.Field(Of TextBox)(control, "_TextBoxPaperUnits").Text)
        ModalDriver.Field(Of TextBox)(control, "_TextBoxScaleName").Text = "1"" = 40'"
        ModalDriver.Field(Of TextBox)(control, "_TextBoxDrawingUnits").Text = "40"
        ' The handler is called through ModalDriver, which invokes it with no sender and
        ' EventArgs.Empty.
        ModalDriver.Call(control, "ButtonOK_Click", Nothing, EventArgs.Empty)
        Assert.True(form.IsDisposed)
        Dim after = ScaleNames()
        Assert.Equal(before.Length + 1, after.Length)
        Assert.Contains("1"" = 40'", after)
        Dim added = Scales.Collection.Single(Function(s) s.ScaleName = "1"" = 40'")
        ' The scale value is paper units over drawing units: 1 / 40 = 0.025.
        Assert.Equal(1 / 40.0, added.ScaleValue, 6)
    End Sub

    <Fact>
    Public Sub Cancel_ClosesWithoutAddingAScale()
        Dim before = ScaleNames()
        Dim hosted = Host()
        ModalDriver.Field(Of TextBox)(hosted.Item2, "_TextBoxScaleName").Text = "never"
        ModalDriver.Call(hosted.Item2, "ButtonCancel_Click", Nothing, EventArgs.Empty)
        Assert.True(hosted.Item1.IsDisposed)
        ' The list matches the one taken before, name for name, so Cancel added nothing to the
        ' drawing.
        Assert.Equal(before, ScaleNames())
    End Sub
End Class
