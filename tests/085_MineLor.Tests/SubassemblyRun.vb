Imports System.Globalization
Imports System.IO
Imports Acad
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a subassembly through acad.exe's dispatch (NETLOAD, then the corridor runner's SUBASSEMBLY command)
''' and reads back what the runner printed for each station.
''' </summary>
Public Class SubassemblyRun
    ''' <summary>
    ''' One printed point: offset and elevation, with Codes left empty when the line carries no
    ''' codes word.
    ''' </summary>
    Public Class SaPoint
        Public Offset As Double
        Public Elevation As Double
        Public Codes As String
    End Class

    Public Class SaLink
        ''' <summary>
        ''' Indices into the same station's Points list, parsed from a comma-separated word.
        ''' </summary>
        Public Points As Integer()
        Public Codes As String
    End Class

    Public Class StationResult
        Public Station As Double
        Public ReadOnly Points As New List(Of SaPoint)
        Public ReadOnly Links As New List(Of SaLink)
        ''' <summary>
        ''' Shapes reuse SaLink because shape lines have the same layout as link lines.
        ''' </summary>
        Public ReadOnly Shapes As New List(Of SaLink)
        ''' <summary>
        ''' Raw text by output name; Output parses it with the invariant culture and throws for a
        ''' name that was never printed.
        ''' </summary>
        Public ReadOnly Outputs As New Dictionary(Of String, String)
        Public ReadOnly Errors As New List(Of String)

        Public Function Output(ByVal name As String) As Double
            Return Double.Parse(Outputs(name), CultureInfo.InvariantCulture)
        End Function
    End Class

    Public ReadOnly Text As String
    Public ReadOnly Stations As New List(Of StationResult)
    ''' <summary>Errors recorded before the first station (parameter steps).</summary>
    Public ReadOnly SetupErrors As New List(Of String)

    Public ReadOnly Property First() As StationResult
        Get
            ' Throws when the runner printed no Station line.
            Return Stations(0)
        End Get
    End Property

    ''' <summary>
    ''' drawingLines run first (ALIGNMENT, SURFACE, LINE ...); settings are the SUBASSEMBLY lines up to END.
    ''' </summary>
    Public Shared Function Run(ByVal dll As String, ByVal className As String, ByVal drawingLines As String(), ByVal ParamArray settings As String()) As SubassemblyRun
        Dim lines As New List(Of String)
        ' The script order is fixed: new drawing, plug-in load, drawing lines, SUBASSEMBLY with
        ' its settings up to END, then QUIT.
        lines.Add("NEW")
        lines.Add("NETLOAD " & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll))
        lines.AddRange(drawingLines)
        lines.Add("SUBASSEMBLY " & className)
        lines.AddRange(settings)
        lines.Add("END")
        lines.Add("QUIT")
        Dim output As New StringWriter()
        ' The whole script is given as one reader of LF-joined lines, and everything printed goes
        ' to output.
        Dim session As New AcadSession(New StringReader(String.Join(vbLf, lines)), output)
        session.Run()
        Return New SubassemblyRun(output.ToString())
    End Function

    Private Sub New(ByVal text As String)
        Me.Text = text
        Dim current As StationResult = Nothing
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        For Each raw As String In text.Split(ControlChars.Lf)
            ' CR is stripped so CRLF output parses the same as LF.
            Dim line As String = raw.TrimEnd(ControlChars.Cr)
            ' Words are split on single spaces, so a codes field never holds a space; w(1) is not
            ' read for points or links.
            Dim w As String() = line.Split(" "c)
            Select Case w(0)
                Case "Station"
                    ' Only a Station line starts a result; a Point, Link, Shape or Output line
                    ' before any Station hits a null current and throws.
                    current = New StationResult With {.Station = Double.Parse(w(1), inv)}
                    Stations.Add(current)
                Case "Point"
                    current.Points.Add(New SaPoint With {.Offset = Double.Parse(w(2), inv), .Elevation = Double.Parse(w(3), inv), .Codes = If(w.Length > 4, w(4), "")})
                Case "Link", "Shape"
                    ' "Link 0 6,0 Top,RWTop" gives Points {6, 0} and Codes "Top,RWTop".
                    Dim l As New SaLink With {.Points = w(2).Split(","c).Select(Function(s) Integer.Parse(s, inv)).ToArray(), .Codes = If(w.Length > 3, w(3), "")}
                    If w(0) = "Link" Then current.Links.Add(l) Else current.Shapes.Add(l)
                Case "Output"
                    Dim eq As Integer = line.IndexOf(" = ")
                    ' "Output " is 7 characters: "Output KeyCover = 0.75" yields the name
                    ' "KeyCover" and the value "0.75", spaces kept.
                    current.Outputs(line.Substring(7, eq - 7)) = line.Substring(eq + 3)
                Case "Error", "Warning", "Info"
                    ' The whole line is kept, so entries start with their kind, e.g. "Error Error:
                    ' ...".
                    If current Is Nothing Then SetupErrors.Add(line) Else current.Errors.Add(line)
            End Select
        Next
    End Sub
End Class
